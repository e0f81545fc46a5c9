' Lets the operator view and change the advanced and manufacturer settings of the master NEO240EN
' or of a selected NEO or NEOExtension unit, and run device actions such as factory reset,
' touch-screen calibration and formatting the frontal SD card. hAPI_NeoAdvancedDataRetrieval fills
' the advanced view with one row per ADVANCED_PARAMS entry from the device's NeoConfig. The view
' then calls hGui_NeoAdvancedEditParameter, hGui_NeoAdvancedDoAction or
' hGui_NeoScreensaverEditValues with the row id and the chosen text. After a failed call, or in
' emulation mode, each handler calls pNeedDataRefresh so the next retrieval pass reloads the rows.
' Two module fields, lastResetDefaultEthConfig and audioFilesSampleRate, keep choices that exist
' only on the host and are shown back in the rows.
Imports NEOc.mdlOEM
Imports NEOc.clsFormNEOadvanced
Imports NEOc.clsNEOcGUI
Imports MELDAREL.Device
Imports MELDAREL.Device.NEO240EN

Module mdlNeoAdvanced
#Region "HMI INTERNATIONAL VARIABLES USED BY OTHER MODULES"
    ''' <summary>
    ''' Row identifiers shared by the view and the handlers. The handlers match the incoming id
    ''' string against CStr of each member, so the view must send the numeric value as text, for
    ''' example "11" for ZALROVIO_BUS_MODE. The same members are the keys of the collection that the
    ''' retrieval pass hands to pDataRefreshed.
    ''' </summary>
    Friend Enum ADVANCED_PARAMS
        FACTORY_RESET = 0
        SAMPLING_FREQ = 1
        SCREEN_CALIBRATION = 2
        UDP_TRIGGERS_ECHO_ENABLE = 3
        PA_MICS_OVERRIDES_ENABLE = 4
        SYSTEM_BEEP_DISABLE = 5
        SCREENSAVER_ENABLE = 6
        SCREENSAVER_HIGH = 7
        SCREENSAVER_LOW = 8
        FORMAT_FRONTAL_SD = 9
        SERIAL_NUMBER = 10
        ZALROVIO_BUS_MODE = 11
        ENABLE_AUDIO_LINK_SUPERVISION = 12
        ENABLE_LOOP_LINK_SUPERVISION_PORT_B = 13
    End Enum
    ''' <summary>
    ''' The factory-reset choice last picked in the editor. The retrieval pass shows it as the
    ''' FACTORY_RESET row's value, so it starts as the ResetearConfiguracionEthernetSi text until
    ''' the operator edits that row.
    ''' </summary>
    Private lastResetDefaultEthConfig As String = My.Resources.ResetearConfiguracionEthernetSi
    ''' <summary>
    ''' The sample rate chosen for audio messages, starting at 24 kHz. It is changed only in the
    ''' SAMPLING_FREQ branch of hGui_NeoAdvancedEditParameter and is never sent to the device from
    ''' here. The retrieval pass turns it back into the _24KHz or _48KHz resource text.
    ''' </summary>
    Friend audioFilesSampleRate As MELDAREL.Device.NEO240EN.AUDIO_SAMPLE_RATES = AUDIO_SAMPLE_RATES.BR_24khz
#End Region


    ''' <summary>
    ''' Runs a one-shot command on the target unit when the operator presses a row's action button.
    ''' devKey chooses the unit: an empty key means the master, otherwise the key is looked up in
    ''' Sistema. param is only used by FACTORY_RESET. A missing id or action, or a key that resolves
    ''' to neither a NEO nor a NEOExtension, gives MISSING_PARAMETERS. The result is always passed
    ''' to pShowErrorDialog at the end, including the result of fcCheckNeoMasterAvailable when the
    ''' master check fails.
    ''' </summary>
    Friend Sub hGui_NeoAdvancedDoAction(ByVal id As String, _
                                    ByVal param As String, _
                                    ByVal action As String, _
                                    ByVal devKey As String)
        Dim res As New Collection
        res = fcCheckNeoMasterAvailable()
        If res("state") = API_RESULT.OK Then
            ' Or is not short-circuit, but both operands are Is Nothing tests, so evaluating both
            ' cannot throw.
            If (id Is Nothing Or action Is Nothing) Then
                res.Clear()
                res.Add(API_RESULT.MISSING_PARAMETERS, "state")
            ElseIf id = String.Empty Or action = String.Empty Then
                res.Clear()
                res.Add(API_RESULT.MISSING_PARAMETERS, "state")
            Else
                Dim neoMaster As NEO240EN = Nothing
                ' neoPlus is filled in the NEO branch below but is not read later in this method.
                If devKey = String.Empty Then
                    Dim unit = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MASTER)
                    neoMaster = unit.DLLReference
                Else
                    Dim selUnit As IEquipment = Sistema.getEquipment(devKey)
                    Dim neoPlus As Boolean = False
                    If selUnit.GetType() Is GetType(NEO) Then
                        neoMaster = DirectCast(selUnit, NEO).DLLReference
                        neoPlus = DirectCast(selUnit, NEO).IsNeoPlus
                    ElseIf selUnit.GetType() Is GetType(NEOExtension) Then
                        neoMaster = DirectCast(selUnit, NEOExtension).DLLReference
                    End If
                End If

                ' The Online checks below always use the master unit fetched here, even when
                ' devKey selected another NEO or an extension. So a command to any unit is refused
                ' with SistemaNoEnlazado whenever the master is offline.
                If Not neoMaster Is Nothing Then
                    Dim unit = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MASTER)
                    ' The state is reset to OK before dispatching, so a branch that issues no
                    ' device call, such as a cancelled dialog, an unknown id or the MANUFACTURER
                    ' filter, leaves the result as OK.
                    res.Clear()
                    res.Add(API_RESULT.OK, "state")

                    ' The view's active filter decides which command table applies. Only ADVANCED
                    ' has commands here, and MANUFACTURER actions do nothing.
                    Dim whichFilter As FILTERS = frmMain.viewProps.viewNeoAdvanced.foWhichFilter

                    Select Case whichFilter
                        Case FILTERS.ADVANCED
                            Select Case id
                                Case CStr(ADVANCED_PARAMS.FACTORY_RESET)
                                    If unit.DLLReference.Online Then
                                        ' Exit Select leaves the inner id Select when the operator
                                        ' does not confirm, so foSetFactoryReset is never called
                                        ' and res stays OK.
                                        If foShowYesNoDialog(My.Resources.AvisoConfiguracionDeFabrica, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) <> DialogResult.Yes Then Exit Select

                                        Dim resetDefaultEthConfig As Boolean
                                        ' param carries the text of the FACTORY_RESET row, which
                                        ' the editor sets from lastResetDefaultEthConfig. It is
                                        ' compared with ResetearConfiguracionEthernetNo to choose
                                        ' the Boolean passed to the device.
                                        If param = My.Resources.ResetearConfiguracionEthernetNo Then
                                            resetDefaultEthConfig = True
                                        Else
                                            resetDefaultEthConfig = False
                                        End If

                                        res = neoMaster.foSetFactoryReset(resetDefaultEthConfig)
                                    Else
                                        foShowOkDialog(My.Resources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    End If
                                Case CStr(ADVANCED_PARAMS.SCREEN_CALIBRATION)
                                    If unit.DLLReference.Online Then
                                        res = neoMaster.foSetOrderCalibration
                                    Else
                                        foShowOkDialog(My.Resources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    End If
                                Case CStr(ADVANCED_PARAMS.FORMAT_FRONTAL_SD)
                                    If unit.DLLReference.Online Then
                                        ' Formatting also needs explicit confirmation. Any answer
                                        ' other than Yes skips the call.
                                        If foShowYesNoDialog(My.Resources.FormatearSDfrontalAviso, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) <> DialogResult.Yes Then Exit Select

                                        res = neoMaster.foSetFormatFrontalSDCard()
                                    Else
                                        foShowOkDialog(My.Resources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    End If
                                Case Else
                            End Select
                        Case FILTERS.MANUFACTURER
                    End Select
                Else
                    res.Clear()
                    res.Add(API_RESULT.MISSING_PARAMETERS, "state")
                End If
            End If

            ' This is reached for every dispatch outcome, including MISSING_PARAMETERS. In
            ' emulation mode the rows are always reloaded, because there is no live device to push
            ' fresh values.
            If (res("state") <> API_RESULT.OK) Or Sistema.WorkMode = WorkingMode.EMULATION Then
                frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
            End If
        End If
        pShowErrorDialog(res, "")
    End Sub

    ''' <summary>
    ''' Applies an edited row value to the target unit, picked by devKey as in
    ''' hGui_NeoAdvancedDoAction. Unlike that method, errors are shown inside each branch rather
    ''' than once at the end. The ADVANCED branch shows either errList, when extension updates
    ''' failed, or the last res. The MANUFACTURER branch shows its own result. A null value counts
    ''' as missing, but an empty value is passed through to the branch.
    ''' </summary>
    Friend Sub hGui_NeoAdvancedEditParameter(ByVal id As String, _
                                    ByVal value As String, _
                                    ByVal devKey As String)
        Dim res As New Collection
        res = fcCheckNeoMasterAvailable()
        Dim errList As String = String.Empty
        Dim isNeo As Boolean
        ' Despite its name, this flag is set to False when at least one NEOExtension exists in
        ' Sistema.Equipment. That turns on the prompt to copy audio-link supervision to
        ' extensions.
        Dim checkExtensions As Boolean = True

        If res("state") = API_RESULT.OK Then
            If (id Is Nothing Or value Is Nothing) Then
                res.Clear()
                res.Add(API_RESULT.MISSING_PARAMETERS, "state")
                pShowErrorDialog(res, "")
            ElseIf id = String.Empty Then
                res.Clear()
                res.Add(API_RESULT.MISSING_PARAMETERS, "state")
                pShowErrorDialog(res, "")
            Else
                ' unit is always the master. It is used only by the serial-number branch to check
                ' the working mode.
                Dim unit = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MASTER)

                Dim neoMaster As NEO240EN = Nothing
                If devKey = String.Empty Then
                    neoMaster = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MASTER).DLLReference
                    isNeo = True
                Else
                    Dim selUnit As IEquipment = Sistema.getEquipment(devKey)
                    Dim neoPlus As Boolean = False
                    If selUnit.GetType() Is GetType(NEO) Then
                        neoMaster = DirectCast(selUnit, NEO).DLLReference
                        isNeo = True
                        neoPlus = DirectCast(selUnit, NEO).IsNeoPlus
                    ElseIf selUnit.GetType() Is GetType(NEOExtension) Then
                        neoMaster = DirectCast(selUnit, NEOExtension).DLLReference
                    End If
                End If

                ' isNeo stays False for an extension target, which stops the audio-link value from
                ' being copied further to other extensions.
                If Not neoMaster Is Nothing Then
                    res.Clear()
                    res.Add(API_RESULT.OK, "state")

                    Dim whichFilter As FILTERS = frmMain.viewProps.viewNeoAdvanced.foWhichFilter

                    Select Case whichFilter
                        Case FILTERS.ADVANCED
                            Select Case id
                                Case CStr(ADVANCED_PARAMS.FACTORY_RESET)
                                    ' Only remembers the choice in lastResetDefaultEthConfig for
                                    ' display and for the later DoAction call. Nothing is sent to
                                    ' the device. Any text other than the No resource is stored as
                                    ' the Si resource.
                                    If value = My.Resources.ResetearConfiguracionEthernetNo Then
                                        lastResetDefaultEthConfig = My.Resources.ResetearConfiguracionEthernetNo
                                    Else
                                        lastResetDefaultEthConfig = My.Resources.ResetearConfiguracionEthernetSi
                                    End If
                                ' Host-side setting only. The _24KHz text always selects 24 kHz.
                                ' Any other text asks for 48 kHz: if the rate is already 48 kHz
                                ' nothing changes and no dialog appears; otherwise the warning
                                ' dialog chooses 48 kHz on Yes and falls back to 24 kHz on any
                                ' other answer.
                                Case CStr(ADVANCED_PARAMS.SAMPLING_FREQ)
                                    If value = My.Resources._24KHz Then
                                        audioFilesSampleRate = AUDIO_SAMPLE_RATES.BR_24khz
                                    ElseIf Not audioFilesSampleRate = AUDIO_SAMPLE_RATES.BR_48khz Then
                                        If foShowYesNoDialog(My.Resources.AvisoFrecuenciaMuestreo48KHz, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                                            audioFilesSampleRate = AUDIO_SAMPLE_RATES.BR_48khz
                                        Else
                                            audioFilesSampleRate = AUDIO_SAMPLE_RATES.BR_24khz
                                        End If
                                    End If
                                Case CStr(ADVANCED_PARAMS.ZALROVIO_BUS_MODE)
                                    Dim busMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES
                                    ' Maps the combo text back to the bus-mode enum by comparing
                                    ' it with the three resource strings. Text that matches none
                                    ' of them leaves busMode at the enum's zero default before it
                                    ' is sent.
                                    Select Case value
                                        Case My.Resources.ACSIbusModeAutodetect
                                            busMode = NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_AUTODETECT
                                        Case My.Resources.ACSIbusModeVersion1
                                            busMode = NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_V1
                                        Case My.Resources.ACSIbusModeVersion2
                                            busMode = NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_V2
                                    End Select

                                    res = neoMaster.foSetZalrovioBusMode(busMode)
                                Case CStr(ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE)
                                    Dim val As Boolean = fbYesNo2Bool(value)

                                    res = neoMaster.foSetEventUDPTriggerEcho(val)
                                Case CStr(ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE)
                                    Dim val As Boolean = fbYesNo2Bool(value)

                                    res = neoMaster.foSetPAMicsOverrideActivation(val)
                                Case CStr(ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE)
                                    Dim val As Boolean = fbYesNo2Bool(value)

                                    ' The second argument is passed as False here and in the
                                    ' audio-link call. Its meaning is defined by the device
                                    ' library.
                                    res = neoMaster.foSetSystemBeepDisable(val, False)
                                Case CStr(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION)
                                    Dim val As Boolean = fbYesNo2Bool(value)
                                    res = neoMaster.foSetAudioLinkSupervisionEnable(val, False)
                                    ' The state is compared with the literal 1 rather than
                                    ' API_RESULT.OK. The copy to extensions is offered only after
                                    ' the master or the selected NEO accepted the change, and
                                    ' never when the edited unit is itself an extension.
                                    If res("state") = 1 And isNeo Then
                                        ' The first pass only detects whether any extension
                                        ' exists, so the question is asked once and not once per
                                        ' extension.
                                        For Each unt As IEquipment In Sistema.Equipment
                                            If unt.GetType() Is GetType(NEOExtension) Then
                                                checkExtensions = False
                                                Exit For
                                            End If
                                        Next

                                        If checkExtensions = False Then
                                            If foShowYesNoDialog(My.Resources.AvisoAplicarValorAExtensions, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                                                ' Each extension gets the same value. res is
                                                ' overwritten on every call, so after the loop it
                                                ' holds the last extension's result, and the refresh
                                                ' check further down uses that result.
                                                For Each unt As IEquipment In Sistema.Equipment
                                                    If unt.GetType() Is GetType(NEOExtension) Then
                                                        res = CType(unt, NEOExtension).DLLReference.foSetAudioLinkSupervisionEnable(val, False)
                                                        If Not res("state") = 1 Then
                                                            ' Builds a single message for all failed extensions.
                                                            ' The header is the Error_ text plus a colon, and
                                                            ' every entry is preceded by a blank line. For
                                                            ' example, FlexnetId 7 is written as "007", followed
                                                            ' by the screen model name and the error text.
                                                            If errList = String.Empty Then
                                                                errList = My.Resources.Error_ & ":"
                                                            End If
                                                            If Not errList = String.Empty Then
                                                                errList &= vbCrLf & vbCrLf
                                                            End If
                                                            errList &= DirectCast(unt, NEOExtension).FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(DirectCast(unt, NEOExtension).Model) & " : " & mdlMain.fsGetErrorText(res)
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Case CStr(ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B)
                                    Dim val As Boolean = fbYesNo2Bool(value)
                                    ' The row shows an "enable" value, but the device keeps a
                                    ' "disable" flag, so the Boolean is inverted here. The
                                    ' retrieval pass inverts it back for display.
                                    res = neoMaster.foSetBackupLinkSupervisionDisable(Not val)
                                Case Else

                            End Select

                            ' An empty errList means no extension failed, or none was updated, so
                            ' the last device result is shown instead. A non-empty list replaces
                            ' that dialog.
                            If errList = String.Empty Then
                                pShowErrorDialog(res, "")
                            Else
                                foShowOkDialog(errList, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, True)
                            End If
                        Case FILTERS.MANUFACTURER
                            ' Manufacturer ids are compared as numbers, so the id text must parse
                            ' as a number.
                            Select Case CDbl(id)
                                Case ADVANCED_PARAMS.SERIAL_NUMBER
                                    ' The serial number is written only when the master unit works
                                    ' in REAL mode. The text is first passed through
                                    ' fsValidateStringForNEO, and the validated string is what
                                    ' gets sent.
                                    If unit.GetWorkingMode = WorkingMode.REAL Then
                                        value = fsValidateStringForNEO(value)
                                        res = neoMaster.foSetSerialNumber(value, True)
                                        pShowErrorDialog(res, "")
                                    Else
                                        foShowOkDialog(My.Resources.ErrorControladorSistemaNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    End If
                                Case Else

                            End Select
                    End Select
                Else
                    res.Clear()
                    res.Add(API_RESULT.MISSING_PARAMETERS, "state")
                    pShowErrorDialog(res, "")
                End If
            End If

            ' As in DoAction, the view is marked for reload after any failure or in emulation. On
            ' the extension path this depends on the last extension's result, not the master's.
            If (res("state") <> API_RESULT.OK) Or Sistema.WorkMode = WorkingMode.EMULATION Then
                frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
            End If
        Else
            ' When the master is unavailable, the error from fcCheckNeoMasterAvailable is shown
            ' and nothing is edited.
            pShowErrorDialog(res, "")
        End If
    End Sub

    ''' <summary>
    ''' Sends the screensaver settings to the master, always the master, in one call. enable counts
    ''' as on when it equals either the Habilitado or the Si resource text. Bad brightness text
    ''' falls back to defaults instead of failing.
    ''' </summary>
    Friend Sub hGui_NeoScreensaverEditValues(ByVal enable As String, ByVal hi As String, ByVal lo As String)
        Dim res As New Collection
        res = fcCheckNeoMasterAvailable()
        If res("state") = API_RESULT.OK Then
            Dim enab As Boolean = False
            If enable = My.Resources.Habilitado Or enable = My.Resources.Si Then
                enab = True
            End If
            Dim hiVal As Byte
            Dim loVal As Byte
            ' Byte.TryParse fails for non-numeric text and for values outside 0 to 255. For
            ' example, hi = "300" gives 100 and lo = "" gives 25. No check is made that the high
            ' level is above the low level.
            If Not Byte.TryParse(hi, hiVal) Then
                hiVal = 100
            End If
            If Not Byte.TryParse(lo, loVal) Then
                loVal = 25
            End If
            res = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MASTER).DLLReference.foSetScreenSaverConfig(enab, hiVal, loVal)
            If (res("state") <> API_RESULT.OK) Or Sistema.WorkMode = WorkingMode.EMULATION Then
                frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
            End If
        End If
        ' The dialog gets either the availability-check result or the device result.
        pShowErrorDialog(res, "")
    End Sub

    ''' <summary>
    ''' Shows the wait dialog before starting the timer. The dialog is closed by
    ''' hAPI_NeoAdvancedDataRetrieval, which hides it on every pass that obtains the mutex.
    ''' </summary>
    Friend Sub hGui_NeoNeoAdvancedStartRefresh(ByVal waitTxt As String)
        pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOAdvancedDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoAdvancedStopRefresh()
        tmrNEOAdvancedDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Timer-driven pass that rebuilds the advanced view's rows. It runs only when the view is
    ''' visible and has asked for a refresh. When neoUpdateOther is set, the pass only marks the
    ''' view for refresh and clears the flag, so the rows are rebuilt on the next tick. Rows are
    ''' added in a fixed order and each id is also added to resSend, which pDataRefreshed receives
    ''' as the list of rows present.
    ''' </summary>
    Friend Sub hAPI_NeoAdvancedDataRetrieval()
        ' Any runtime error jumps to fallo, which still hides the wait dialog and releases the
        ' mutex, so a failing pass does not leave mutProcessingOther held.
        On Error GoTo fallo
        ' Waits at most 100 ms for the shared mutex. If another operation holds it, this tick is
        ' skipped without hiding the wait dialog and without releasing the mutex, because it was
        ' never acquired.
        If Not mutProcessingOther.WaitOne(100) Then Exit Sub
        Dim res As Collection = fcCheckNeoMasterAvailable()
        If res("state") = API_RESULT.OK Then
            If Not frmMain.viewProps.viewNeoAdvanced Is Nothing Then
                If frmMain.viewProps.viewNeoAdvanced.fbIsVisible Then
                    If neoUpdateOther Then
                        frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
                        neoUpdateOther = False
                    Else
                        If frmMain.viewProps.viewNeoAdvanced.fbNeedDataRefresh Then
                            Dim resSend As New Collection
                            Dim unitId As String = frmMain.viewProps.viewNeoAdvanced.fsWhichDevice

                            Dim unit As IEquipment = Nothing
                            Dim neoUnit As NEO = Nothing
                            Dim neoMaster As NEO240EN = Nothing
                            Dim isNeo As Boolean = False
                            Dim sampleFreq As String = My.Resources._24KHz

                            ' A null device id leaves neoMaster as Nothing, so no rows are added
                            ' and pDataRefreshed gets an empty collection. An empty id means the
                            ' master.
                            If Not unitId Is Nothing Then
                                If Not unitId = String.Empty Then
                                    unit = Sistema.getEquipment(unitId)
                                    If unit.GetType() Is GetType(NEO) Then
                                        neoMaster = DirectCast(unit, NEO).DLLReference
                                        isNeo = True
                                    ElseIf unit.GetType() Is GetType(NEOExtension) Then
                                        neoMaster = DirectCast(unit, NEOExtension).DLLReference
                                    End If
                                Else
                                    neoUnit = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MASTER)
                                    If Not neoUnit Is Nothing Then
                                        neoMaster = neoUnit.DLLReference
                                    End If
                                End If
                            End If

                            If Not neoMaster Is Nothing Then
                                Dim neoConfigLocal As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG
                                ' Device settings for the NEO rows are read from neoConfigLocal.
                                ' The extension-only branch below reads neoMaster.NeoConfig
                                ' directly.
                                neoConfigLocal = neoMaster.NeoConfig

                                Dim whichFilter As FILTERS = frmMain.viewProps.viewNeoAdvanced.foWhichFilter
                                Select Case whichFilter
                                    Case FILTERS.ADVANCED
                                        Dim ACSIbusMode As String = String.Empty
                                        Dim UDPEchoEnable As String = String.Empty
                                        Dim PAMicsOvrEnable As String = String.Empty
                                        Dim SystemBeepDisable As String = String.Empty
                                        Dim ScreenSaverEnable As String = String.Empty
                                        Dim AudioLinkEnable As String = String.Empty
                                        Dim LoopLinkEnable As String = String.Empty

                                        ' An empty device id selects the master, so it gets the
                                        ' full NEO row set. For a non-empty id, isNeo was set only
                                        ' if the unit is a NEO.
                                        If unitId = String.Empty Then isNeo = True

                                        ' The factory-reset row appears for every unit type. Its
                                        ' value column shows the last choice made in the editor,
                                        ' not a value read from the device.
                                        frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.FACTORY_RESET, _
                                                                                            My.Resources.CargarConfiguracionDeFabrica, _
                                                                                            lastResetDefaultEthConfig, _
                                                                                            My.Resources.Ejecutar)
                                        ' Collection keys must be unique. Each id is added once
                                        ' per pass, because the two audio-link additions sit in
                                        ' branches that exclude each other, and resSend is rebuilt
                                        ' from scratch on every pass.
                                        resSend.Add(ADVANCED_PARAMS.FACTORY_RESET, ADVANCED_PARAMS.FACTORY_RESET)

                                        If isNeo Then
                                            ' The combo text for the bus mode is looked up from
                                            ' the mode configured on the device.
                                            ACSIbusMode = COMBO_OPS_ZALROVIO_BUS_MODE(neoConfigLocal.zalrovio.busConfiguredMode)

                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.FORMAT_FRONTAL_SD, _
                                                                                                My.Resources.FormatearSDfrontal, _
                                                                                                 Nothing, _
                                                                                                My.Resources.Ejecutar)
                                            resSend.Add(ADVANCED_PARAMS.FORMAT_FRONTAL_SD, ADVANCED_PARAMS.FORMAT_FRONTAL_SD)

                                            ' If audioFilesSampleRate holds neither 24 kHz nor 48
                                            ' kHz, the row keeps the _24KHz default set when
                                            ' sampleFreq was declared.
                                            If audioFilesSampleRate = AUDIO_SAMPLE_RATES.BR_24khz Then
                                                sampleFreq = My.Resources._24KHz
                                            ElseIf audioFilesSampleRate = AUDIO_SAMPLE_RATES.BR_48khz Then
                                                sampleFreq = My.Resources._48KHz
                                            End If

                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SAMPLING_FREQ, _
                                                                                                My.Resources.FrecuenciaMuestreoMensajes, _
                                                                                                sampleFreq, _
                                                                                                Nothing)
                                            resSend.Add(ADVANCED_PARAMS.SAMPLING_FREQ, ADVANCED_PARAMS.SAMPLING_FREQ)

                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREEN_CALIBRATION, _
                                                                                              My.Resources.CalibrarPantallaTactil, _
                                                                                              Nothing, _
                                                                                              My.Resources.Ejecutar)
                                            resSend.Add(ADVANCED_PARAMS.SCREEN_CALIBRATION, ADVANCED_PARAMS.SCREEN_CALIBRATION)

                                            UDPEchoEnable = fsBool2YesNo(neoConfigLocal.deviceInfo.enableUDPTriggerEcho)
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE, _
                                                                                              My.Resources.HabilitarEcoTriggersUDP, _
                                                                                              UDPEchoEnable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE, ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE)

                                            PAMicsOvrEnable = fsBool2YesNo(neoConfigLocal.deviceInfo.enableOverrideWithPAMics)
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE, _
                                                                                              My.Resources.HabilitarOverridesYVolumenVAConMicrofonosPA, _
                                                                                              PAMicsOvrEnable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE, ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE)

                                            SystemBeepDisable = fsBool2YesNo(neoConfigLocal.deviceInfo.Disable_system_beep)
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE, _
                                                                                              My.Resources.DeshabilitarPitidoDelSistema, _
                                                                                              SystemBeepDisable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE, ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE)

                                            Dim ssave As MELDAREL.Device.NEO240EN.sT_SCREEN_SAVER_CONFIG = neoConfigLocal.deviceInfo.ScreenSaver
                                            ' Screensaver values come from the device record,
                                            ' while edits go through
                                            ' hGui_NeoScreensaverEditValues. The same string
                                            ' variable is reused for the enable text and then for
                                            ' the high and low level numbers.
                                            If ssave.enable Then ScreenSaverEnable = My.Resources.Si Else ScreenSaverEnable = My.Resources.No
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREENSAVER_ENABLE, _
                                                                                              My.Resources.SalvapantallasActivar, _
                                                                                              ScreenSaverEnable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.SCREENSAVER_ENABLE, ADVANCED_PARAMS.SCREENSAVER_ENABLE)

                                            ScreenSaverEnable = ssave.hiLevel.ToString
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREENSAVER_HIGH, _
                                                                                              My.Resources.SalvapantallasNivelBrilloAlto, _
                                                                                              ScreenSaverEnable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.SCREENSAVER_HIGH, ADVANCED_PARAMS.SCREENSAVER_HIGH)

                                            ScreenSaverEnable = ssave.loLevel.ToString
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREENSAVER_LOW, _
                                                                                              My.Resources.SalvapantallasNivelBrilloBajo, _
                                                                                              ScreenSaverEnable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.SCREENSAVER_LOW, ADVANCED_PARAMS.SCREENSAVER_LOW)

                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ZALROVIO_BUS_MODE, _
                                                                                              My.Resources.ACSIbusMode, _
                                                                                              ACSIbusMode, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.ZALROVIO_BUS_MODE, ADVANCED_PARAMS.ZALROVIO_BUS_MODE)

                                            AudioLinkEnable = fsBool2YesNo(neoConfigLocal.deviceInfo.enableAudioLinkSupervision)
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, _
                                                                                              My.Resources.HabilitarSupervisionEnlaceAudio, _
                                                                                              AudioLinkEnable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION)

                                            ' The loop-link row on port B appears only in NeoPlus
                                            ' projects. The device's disable flag is inverted so
                                            ' the row reads as "enable", matching the inversion in
                                            ' the editor.
                                            If Sistema.isNeoPlusProject() Then
                                                LoopLinkEnable = fsBool2YesNo(Not neoConfigLocal.deviceInfo.disableNetworkBackupLinkSupervision)
                                                frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B, _
                                                                                    My.Resources.HabilitarSupervisionDeEnlaceBucle, _
                                                                                    LoopLinkEnable, _
                                                                                    Nothing)
                                                resSend.Add(ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B, ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B)
                                            End If
                                        ElseIf Not neoMaster Is Nothing Then
                                            AudioLinkEnable = fsBool2YesNo(neoMaster.NeoConfig.deviceInfo.enableAudioLinkSupervision)
                                            frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, _
                                                                                              My.Resources.HabilitarSupervisionEnlaceAudio, _
                                                                                              AudioLinkEnable, _
                                                                                              Nothing)
                                            resSend.Add(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION)
                                        End If

                                    Case FILTERS.MANUFACTURER

                                End Select

                                neoConfigLocal = Nothing
                            End If

                            ' The view receives the ids of the rows just added. The wait dialog is
                            ' hidden here, and again below for passes that did not rebuild.
                            frmMain.viewProps.viewNeoAdvanced.pDataRefreshed(resSend)
                            pHideWaitDialog()
                            resSend.Clear()
                            resSend = Nothing
                        End If
                    End If
                End If
            End If
        End If

        ' Reached on every non-error path after the mutex was obtained. This closes the wait
        ' dialog from hGui_NeoNeoAdvancedStartRefresh even when the view was hidden or no refresh
        ' was needed.
        pHideWaitDialog()

        mutProcessingOther.ReleaseMutex()

        Exit Sub
' Error exit. This mirrors the normal ending so the dialog and the mutex are never left in place
' after an exception.
fallo:
        pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub

End Module

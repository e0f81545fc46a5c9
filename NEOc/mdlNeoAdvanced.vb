' Handles the advanced-parameters view for NEO controllers and their extensions. GUI handlers run
' one-shot actions or write edited values through the selected device's DLL object, and the
' retrieval routine rebuilds the view's rows from that object's NeoConfig. Each handler first
' calls fcCheckNeoMasterAvailable, then picks its target from devKey: empty means the active
' controller, a NEO key means that unit, and a NEOExtension key means that extension. It then
' dispatches on the view's filter and on the numeric id. After a failed write, or in Offline mode,
' the handlers flag the view with pNeedDataRefresh so a later hAPI_NeoAdvancedDataRetrieval pass
' redraws it, and that pass holds mutProcessingOther while reading.
Imports MELDAREL.Device.NEO240EN

Module mdlNeoAdvanced

    ''' <summary>
    ''' Members are matched as numbers. Ids arrive as text, and Select Case compares them
    ''' numerically with these values. The same values become the Collection keys, e.g.
    ''' SERIAL_NUMBER is "10" and ZALROVIO_BUS_MODE is "11". Add new members only at the end, because
    ''' reordering shifts every id.
    ''' </summary>
    Friend Enum ADVANCED_PARAMS
        ''' <summary>
        ''' The displayed value of this member, like that of SAMPLING_FREQ, is not read from
        ''' NeoConfig. The retrieval shows lastResetDefaultEthConfig and audioFilesSampleRate from
        ''' this module instead.
        ''' </summary>
        FACTORY_RESET                           ' No se recupera de nada
        SAMPLING_FREQ                           ' No se recupera de nada
        SCREEN_CALIBRATION
        UDP_TRIGGERS_ECHO_ENABLE
        PA_MICS_OVERRIDES_ENABLE
        SYSTEM_BEEP_DISABLE
        SCREENSAVER_ENABLE
        SCREENSAVER_HIGH
        SCREENSAVER_LOW
        FORMAT_FRONTAL_SD
        SERIAL_NUMBER
        ZALROVIO_BUS_MODE
        ENABLE_AUDIO_LINK_SUPERVISION
        ENABLE_LOOP_LINK_SUPERVISION_PORT_B
    End Enum

    ''' <summary>
    ''' Message audio rate, kept only in memory: hGui_NeoAdvancedEditParameter sets it and the
    ''' retrieval shows it as the SAMPLING_FREQ row. Nothing in this module sends it to a device,
    ''' and it starts at 24000 whenever the module is loaded.
    ''' </summary>
    Friend audioFilesSampleRate As AUDIO_SAMPLE_RATES = 24000
    ''' <summary>
    ''' Last Ethernet choice for the factory-reset row, shown as that row's value. It starts at the
    ''' Yes text, and hGui_NeoAdvancedEditParameter stores either exactly the No text or the Yes
    ''' text.
    ''' </summary>
    Private lastResetDefaultEthConfig As String = My.Resources.StringResources.ResetearConfiguracionEthernetSi

    ''' <summary>
    ''' Runs one of the three execute-button actions (factory reset, touch-screen calibration, front
    ''' SD format) on the resolved device. param carries the factory-reset Ethernet choice, while
    ''' action only has to be non-empty.
    ''' </summary>
    Friend Sub hGui_NeoAdvancedDoAction(id As String, param As String, action As String, devKey As String)
        Dim col As Collection
        Dim neoAd As MELDAREL.Device.NEO240EN
        Dim eq As IEquipment
        Dim neoEq As NEO
        Dim isNeoPlus As Boolean

        ' When the master is unavailable, all work is skipped and this result collection goes
        ' straight to pShowErrorDialog at the end.
        col = fcCheckNeoMasterAvailable()
        If col("state") = API_RESULT.OK Then
            If IsNothing(id) Or IsNothing(action) Then
                col.Clear()
                col.Add(API_RESULT.MISSING_PARAMETERS, "state")
            Else
                ' A null or empty id or action both count as missing; param and devKey are not
                ' checked.
                If id = String.Empty Or action = String.Empty Then
                    col.Clear()
                    col.Add(API_RESULT.MISSING_PARAMETERS, "state")
                Else
                    neoAd = Nothing

                    ' In Visual Basic a Nothing string compares equal to String.Empty, so a null
                    ' devKey also selects the active controller.
                    If devKey = String.Empty Then
                        neoAd = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference
                    Else
                        eq = General.Sistema.getEquipment(devKey)
                        ' The type match is exact: equipment of any other type leaves neoAd
                        ' Nothing and ends in MISSING_PARAMETERS below.
                        If eq.GetType = GetType(NEO) Then
                            ' Equipo NEOplus
                            neoEq = CType(eq, NEO)
                            neoAd = neoEq.DLLReference
                            isNeoPlus = neoEq.IsNeoPlus
                        ElseIf eq.GetType = GetType(NEOExtension) Then
                            ' Equipo NEOminus
                            neoAd = CType(eq, NEOExtension).DLLReference
                        End If
                    End If

                    If Not IsNothing(neoAd) Then
                        Dim neoMstr As NEO

                        ' The online checks below always use the active controller's link, even
                        ' when the target is an extension.
                        neoMstr = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                        col.Clear()
                        ' State is reset to OK before dispatching, so a cancelled dialog, an
                        ' unhandled id or an offline warning all end with state OK.
                        col.Add(API_RESULT.OK, "state")

                        ' Only the ADVANCED filter has actions; under any other filter nothing
                        ' runs and the state stays OK.
                        Select Case clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.foWhichFilter

                            Case clsFormNEOadvanced.FILTERS.ADVANCED
                                ' id is text that is compared numerically with the members, e.g.
                                ' "9" selects FORMAT_FRONTAL_SD.
                                Select Case id
                                    Case ADVANCED_PARAMS.FACTORY_RESET
                                        If neoMstr.DLLReference.Online Then
                                            ' Only a Yes to the warning runs the reset; on No, col
                                            ' keeps the OK set above.
                                            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoConfiguracionDeFabrica, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                                                ' En este caso el parámetro lo que indica es si se sobreescribe la configuración de ethernet, así que si el usuario pulsa NO querrá decir que SE MANTENGA la configuración de los parámetros de ethernet a SI se quiere resetear
                                                col = neoAd.foSetFactoryReset(param = My.Resources.StringResources.ResetearConfiguracionEthernetNo)
                                            End If
                                        Else
                                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                        End If

                                    Case ADVANCED_PARAMS.SCREEN_CALIBRATION
                                        If neoMstr.DLLReference.Online Then
                                            col = neoAd.foSetOrderCalibration
                                        Else
                                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                        End If

                                    Case ADVANCED_PARAMS.FORMAT_FRONTAL_SD
                                        If neoMstr.DLLReference.Online Then
                                            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.FormatearSDfrontalAviso, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                                                col = neoAd.foSetFormatFrontalSDCard
                                            End If
                                        Else
                                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.SistemaNoEnlazado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                        End If

                                End Select

                        End Select
                    Else
                        ' Reached when no DLL object was resolved, for example when devKey names
                        ' equipment of another type.
                        col.Clear()
                        col.Add(API_RESULT.MISSING_PARAMETERS, "state")
                    End If
                End If
            End If

            ' A refresh after a failure makes the next retrieval pass rebuild the rows from
            ' NeoConfig, so a value that was not applied does not stay on screen. In Offline mode
            ' it refreshes even on success.
            If col("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
            End If
        End If

        ' Every path reaches this call, so a failed master check, missing parameters and a failed
        ' action each arrive with their own state.
        pShowErrorDialog(col, "")
    End Sub

    ''' <summary>
    ''' Writes one edited value to the resolved device, except that FACTORY_RESET and SAMPLING_FREQ
    ''' only change this module's fields. Unlike hGui_NeoAdvancedDoAction, each branch shows its own
    ''' dialog, and an empty value is accepted; only id must be non-empty.
    ''' </summary>
    Friend Sub hGui_NeoAdvancedEditParameter(id As String, value As String, devKey As String)
        Dim col As Collection
        Dim textoError As String
        Dim neoAd As MELDAREL.Device.NEO240EN
        Dim eq As IEquipment
        Dim neoEq As NEO
        Dim isNeoPlus As Boolean
        Dim singleEquipment As Boolean
        Dim allExtensionsAudioLinkSupervisionEnable As Boolean

        col = fcCheckNeoMasterAvailable()
        textoError = String.Empty
        ' This flag starts True and turns False as soon as any NEOExtension exists in the system,
        ' which is what triggers the offer to copy audio-link supervision to the extensions.
        allExtensionsAudioLinkSupervisionEnable = True

        If col("state") = API_RESULT.OK Then
            If IsNothing(id) Or IsNothing(value) Then
                col.Clear()
                col.Add(API_RESULT.MISSING_PARAMETERS, "state")
                pShowErrorDialog(col, "")
            Else
                If id = String.Empty Then
                    col.Clear()
                    col.Add(API_RESULT.MISSING_PARAMETERS, "state")
                    pShowErrorDialog(col, "")
                Else
                    ' Used only by the MANUFACTURER branch, to require an online controller before
                    ' the serial number is written.
                    Dim neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                    neoAd = Nothing

                    If devKey = String.Empty Then
                        neoAd = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference
                        ' singleEquipment is True for the active controller or a NEO unit and
                        ' stays False for an extension. As a result, only an edit made on a
                        ' controller can be propagated to the extensions.
                        singleEquipment = True
                    Else
                        eq = General.Sistema.getEquipment(devKey)
                        If eq.GetType = GetType(NEO) Then
                            ' Equipo NEOplus
                            neoEq = CType(eq, NEO)
                            neoAd = neoEq.DLLReference
                            singleEquipment = True
                            isNeoPlus = neoEq.IsNeoPlus
                        ElseIf eq.GetType = GetType(NEOExtension) Then
                            ' Equipo NEOminus
                            neoAd = CType(eq, NEOExtension).DLLReference
                        End If
                    End If

                    If Not IsNothing(neoAd) Then
                        col.Clear()
                        col.Add(API_RESULT.OK, "state")

                        Select Case clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.foWhichFilter

                            Case clsFormNEOadvanced.FILTERS.ADVANCED

                                Select Case id

                                    Case ADVANCED_PARAMS.FACTORY_RESET
                                        ' Only the exact No text is kept as No; any other value,
                                        ' including empty, is stored as the Yes text. Nothing is
                                        ' sent to the device.
                                        If value = My.Resources.StringResources.ResetearConfiguracionEthernetNo Then
                                            lastResetDefaultEthConfig = My.Resources.StringResources.ResetearConfiguracionEthernetNo
                                        Else
                                            lastResetDefaultEthConfig = My.Resources.StringResources.ResetearConfiguracionEthernetSi
                                        End If

                                    Case ADVANCED_PARAMS.SAMPLING_FREQ
                                        ' Choosing 24 kHz applies at once. Any other value asks
                                        ' for confirmation only when the rate is not already
                                        ' 48000. From 24000, Yes gives SAMPLE_48KHZ and No falls
                                        ' back to SAMPLE_24KHZ; at 48000, nothing changes and no
                                        ' dialog appears.
                                        If value = My.Resources.StringResources._24KHz Then
                                            audioFilesSampleRate = 24000
                                        ElseIf audioFilesSampleRate <> 48000 Then
                                            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoFrecuenciaMuestreo48KHz, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                                                audioFilesSampleRate = AUDIO_SAMPLE_RATES.SAMPLE_48KHZ
                                            Else
                                                audioFilesSampleRate = AUDIO_SAMPLE_RATES.SAMPLE_24KHZ
                                            End If
                                        End If

                                    Case ADVANCED_PARAMS.ZALROVIO_BUS_MODE
                                        ' Text matching none of the three mode strings keeps
                                        ' AUTO_DETECTION, so an unknown value is written as
                                        ' auto-detection rather than rejected.
                                        Dim zalrovioBusMode As ZALROVIO_BUS_MODES = ZALROVIO_BUS_MODES.AUTO_DETECTION

                                        Select Case value
                                            Case My.Resources.StringResources.ACSIbusModeAutodetect
                                                zalrovioBusMode = ZALROVIO_BUS_MODES.AUTO_DETECTION
                                            Case My.Resources.StringResources.ACSIbusModeVersion1
                                                zalrovioBusMode = ZALROVIO_BUS_MODES.AMCP_1
                                            Case My.Resources.StringResources.ACSIbusModeVersion2
                                                zalrovioBusMode = ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_ACSINET
                                        End Select

                                        col = neoAd.foSetZalrovioBusMode(zalrovioBusMode)

                                    Case ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE
                                        Dim activado As Boolean

                                        ' fbYesNo2Bool turns the view's Yes/No text into the flag
                                        ' passed to the DLL; the next two cases follow the same
                                        ' pattern.
                                        activado = mdlGeneralGUI.fbYesNo2Bool(value)
                                        col = neoAd.foSetEventUDPTriggerEcho(activado)

                                    Case ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE
                                        Dim activado As Boolean

                                        activado = mdlGeneralGUI.fbYesNo2Bool(value)
                                        col = neoAd.foSetPAMicsOverrideActivation(activado)

                                    Case ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE
                                        Dim activado As Boolean

                                        activado = mdlGeneralGUI.fbYesNo2Bool(value)
                                        col = neoAd.foSetSystemBeepDisable(activado, False)

                                    Case ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION
                                        Dim activado As Boolean

                                        activado = mdlGeneralGUI.fbYesNo2Bool(value)
                                        col = neoAd.foSetAudioLinkSupervisionEnable(activado, False)
                                        ' Propagation is offered only when the write succeeded and
                                        ' the target is the controller or a NEO unit; editing an
                                        ' extension changes that extension alone.
                                        If col("state") = NEO_RESULT.OK And singleEquipment Then
                                            ' hay que comprobar que en el sistema no haya equipos NEOminus
                                            For Each eq In General.Sistema.Equipment
                                                If eq.GetType = GetType(NEOExtension) Then
                                                    ' Hay equipos NEOminus
                                                    allExtensionsAudioLinkSupervisionEnable = False
                                                    Exit For
                                                End If
                                            Next

                                            If Not allExtensionsAudioLinkSupervisionEnable Then
                                                ' Extender a extensiones si hay que cambiar el valor
                                                If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoAplicarValorAExtensions, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                                                    For Each eq In General.Sistema.Equipment
                                                        If eq.GetType = GetType(NEOExtension) Then
                                                            ' Each extension overwrites col, so after the loop
                                                            ' col holds the last extension's result. That result
                                                            ' is what the refresh check at the end of this
                                                            ' method tests.
                                                            col = CType(eq, NEOExtension).DLLReference.foSetAudioLinkSupervisionEnable(activado, False)
                                                            If col("state") <> NEO_RESULT.OK Then
                                                                ' The first failure writes the Error heading.
                                                                ' Because the heading makes textoError non-empty,
                                                                ' every entry, the first included, is then preceded
                                                                ' by a blank line.
                                                                If textoError = String.Empty Then
                                                                    textoError = My.Resources.StringResources.Error_ & ":"
                                                                End If
                                                                If textoError <> String.Empty Then
                                                                    textoError &= vbCrLf & vbCrLf
                                                                End If
                                                                ' Each entry is the three-digit Flexnet id, the
                                                                ' screen model name and the error text; for example,
                                                                ' id 7 gives "007 <model> : <error>".
                                                                textoError &= CType(eq, NEOExtension).FlexnetId.ToString("000") & " " & fsGetScreenModelNamesFromInnerModelNames(CType(eq, NEOExtension).Model) & " : " & fsGetErrorText(col)
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If

                                    Case ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B
                                        Dim activado As Boolean

                                        activado = mdlGeneralGUI.fbYesNo2Bool(value)
                                        ' The DLL takes a disable flag, so the Yes/No enable value
                                        ' is inverted; the retrieval inverts
                                        ' disableNetworkBackupLinkSupervision back for display.
                                        col = neoAd.foSetBackupLinkSupervisionDisable(Not activado)

                                End Select

                                ' En caso de que el equipo no sea sólo uno mostramos un mensaje de a cuales no se ha podido propagar el mal funcionamiento
                                If textoError = String.Empty Then
                                    ' With no propagation failures, col's own state is shown.
                                    ' Otherwise the collected list is shown in its place.
                                    pShowErrorDialog(col, "")
                                Else
                                    clsNEOcGUI.foShowOkDialog(textoError, STR_APP_NAME, clsFrmDialog.Image.Warning, "", True)
                                End If

                            Case clsFormNEOadvanced.FILTERS.MANUFACTURER

                                ' Only the serial number is editable under this filter; any other
                                ' id leaves state OK and shows nothing.
                                If id = ADVANCED_PARAMS.SERIAL_NUMBER Then
                                    If neoMaster.GetWorkingMode = Sys.WorkingMode.Online Then
                                        ' The text is passed through fsValidateStringForNEO, and
                                        ' the write happens only while the active controller
                                        ' reports Online.
                                        value = fsValidateStringForNEO(value)
                                        col = neoAd.foSetSerialNumber(value, True)
                                        pShowErrorDialog(col, "")
                                    Else
                                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoConexion, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                    End If
                                End If

                        End Select

                    Else
                        ' Same outcome as in hGui_NeoAdvancedDoAction when no DLL object was
                        ' resolved.
                        col.Clear()
                        col.Add(API_RESULT.MISSING_PARAMETERS, "state")
                        pShowErrorDialog(col, "")
                    End If
                End If
            End If

            ' After a propagation loop, the state tested here is that of the last extension
            ' written, not that of the original target.
            If col("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
            End If
        Else
            ' Master unavailable: this is the only dialog shown on this path.
            pShowErrorDialog(col, "")
        End If
    End Sub

    ''' <summary>
    ''' Writes the screensaver enable flag and the high and low brightness levels, always to the
    ''' active controller, with no devKey to choose another device.
    ''' </summary>
    Friend Sub hGui_NeoScreensaverEditValues(enable As String, hi As String, lo As String)
        Dim col As Collection
        Dim neoAd As MELDAREL.Device.NEO240EN
        Dim ena As Boolean
        Dim loVol As Byte
        Dim hiVol As Byte

        col = fcCheckNeoMasterAvailable()
        If col("state") = API_RESULT.OK Then
            ena = False
            ' Either the Enabled text or the Yes text turns it on; any other text, including null,
            ' turns it off.
            If enable = My.Resources.StringResources.Habilitado Or enable = My.Resources.StringResources.Si Then
                ena = True
            End If
            ' Byte.TryParse accepts only whole numbers from 0 to 255. Anything else, e.g. "300",
            ' "-5" or empty, silently falls back to 100 for the high level and 25 for the low
            ' level.
            If Not Byte.TryParse(hi, hiVol) Then
                hiVol = 100
            End If
            If Not Byte.TryParse(lo, loVol) Then
                loVol = 25
            End If

            neoAd = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference
            col = neoAd.foSetScreenSaverConfig(ena, hiVol, loVol)

            If col("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
            End If
        End If

        ' Also reached when the master is unavailable, so that failure is reported too.
        pShowErrorDialog(col, "")
    End Sub

    ''' <summary>
    ''' Opens the wait dialog and starts the retrieval timer. hAPI_NeoAdvancedDataRetrieval hides
    ''' the dialog once it holds mutProcessingOther, so a pass that cannot take the mutex leaves the
    ''' dialog up.
    ''' </summary>
    Friend Sub hGui_NeoNeoAdvancedStartRefresh(waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOAdvancedDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoAdvancedStopRefresh()
        ' Stopping the timer leaves the view's rows and any open wait dialog unchanged.
        tmrNEOAdvancedDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Rebuilds the rows of the advanced view from the selected device's NeoConfig when the view is
    ''' visible and flagged for refresh, then hands the row keys to pDataRefreshed. A NEO unit or
    ''' the active controller gets the full list; an extension gets only the factory-reset and
    ''' audio-link supervision rows.
    ''' </summary>
    Friend Sub hAPI_NeoAdvancedDataRetrieval()
        Dim sectorized As Boolean
        Dim params As Collection
        Dim eq As IEquipment
        Dim neoEq As NEO
        Dim neoDll As MELDAREL.Device.NEO240EN
        Dim neoMstr As NEO
        Dim deviceId As String
        Dim sampleRate As String

        ' Any runtime error jumps to L0, which hides the wait dialog and releases the mutex;
        ' pDataRefreshed is skipped for that pass.
        On Error GoTo L0

        ' Waits at most 100 ms for mutProcessingOther. When it stays busy, the pass returns
        ' without releasing a mutex it does not own.
        If Not mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If

        ' AndAlso stops before touching viewNeoAdvanced when the master is unavailable or the view
        ' does not exist.
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.fbIsVisible Then

            ' neoUpdateOther only re-flags the view and clears itself; the rows are rebuilt on a
            ' later pass, not this one.
            If neoUpdateOther Then
                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pNeedDataRefresh()
                neoUpdateOther = False

            ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.fbNeedDataRefresh Then
                params = New Collection

                deviceId = clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.fsWhichDevice

                eq = Nothing
                neoMstr = Nothing
                neoDll = Nothing
                sectorized = False
                sampleRate = My.Resources.StringResources._24KHz

                ' A null deviceId resolves no device, so the pass still calls pDataRefreshed, but
                ' with an empty params.
                If Not deviceId Is Nothing Then
                    If deviceId <> String.Empty Then
                        eq = General.Sistema.getEquipment(deviceId)
                        If eq.GetType = GetType(NEO) Then
                            ' Equipo NEOplus
                            neoEq = CType(eq, NEO)
                            neoDll = neoEq.DLLReference
                            ' sectorized selects the full row list. It is set for a NEO unit and,
                            ' further down, for the master case; it stays False for an extension.
                            sectorized = True
                        ElseIf eq.GetType = GetType(NEOExtension) Then
                            ' Equipo NEOminus
                            neoDll = CType(eq, NEOExtension).DLLReference
                        End If
                    Else
                        ' Caso de ¿cualquiera? (master) o deviceId = String.Empty
                        neoMstr = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                        If Not IsNothing(neoMstr) Then
                            neoDll = neoMstr.DLLReference
                        End If
                    End If
                End If

                If Not IsNothing(neoDll) Then
                    Dim neoConfig As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG

                    neoConfig = neoDll.NeoConfig
                    Select Case clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.foWhichFilter

                        Case clsFormNEOadvanced.FILTERS.ADVANCED
                            Dim zalrovioBusMode As String = String.Empty
                            Dim enableOverridesWithPAMics As String = String.Empty
                            Dim enableUDPTriggerEcho As String = String.Empty
                            Dim systemBeepDisabled As String = String.Empty
                            Dim isEnabledAudioLinkSupervision As String = String.Empty
                            Dim loopLinkSupervisionEnabled As String = String.Empty
                            Dim strValue As String = String.Empty

                            ' deviceId is empty here only in the master case, since a null id
                            ' leaves neoDll Nothing and never reaches this point.
                            If deviceId = String.Empty Then
                                sectorized = True
                            End If

                            ' Factory-reset
                            clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.FACTORY_RESET, My.Resources.StringResources.CargarConfiguracionDeFabrica, lastResetDefaultEthConfig, My.Resources.StringResources.Ejecutar)
                            ' Every row gets a matching params entry. Rows given the Execute
                            ' caption, like this one, the SD row and the calibration row, are
                            ' exactly the ids hGui_NeoAdvancedDoAction handles; the other rows
                            ' carry a value instead.
                            params.Add(ADVANCED_PARAMS.FACTORY_RESET, ADVANCED_PARAMS.FACTORY_RESET)

                            ' The bus-mode text is looked up from busConfiguredMode here, but its
                            ' row is added later, after the screensaver rows.
                            If sectorized Then
                                ' Modo ZALROVIO CS
                                zalrovioBusMode = COMBO_OPS_ZALROVIO_BUS_MODE(neoConfig.zalrovio.busConfiguredMode)

                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.FORMAT_FRONTAL_SD, My.Resources.StringResources.FormatearSDfrontal, Nothing, My.Resources.StringResources.Ejecutar)
                                params.Add(ADVANCED_PARAMS.FORMAT_FRONTAL_SD, ADVANCED_PARAMS.FORMAT_FRONTAL_SD)

                                ' Frecuencia de audios de mensajes
                                If audioFilesSampleRate = AUDIO_SAMPLE_RATES.SAMPLE_24KHZ Then
                                    ' sampleRate starts as the 24 kHz text, so a rate matching
                                    ' neither member is also shown as 24 kHz.
                                    sampleRate = My.Resources.StringResources._24KHz
                                ElseIf audioFilesSampleRate = AUDIO_SAMPLE_RATES.SAMPLE_48KHZ Then
                                    sampleRate = My.Resources.StringResources._48KHz
                                End If
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SAMPLING_FREQ, My.Resources.StringResources.FrecuenciaMuestreoMensajes, sampleRate, Nothing)
                                params.Add(ADVANCED_PARAMS.SAMPLING_FREQ, ADVANCED_PARAMS.SAMPLING_FREQ)

                                ' Calibrar pantalla táctil
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREEN_CALIBRATION, My.Resources.StringResources.CalibrarPantallaTactil, Nothing, My.Resources.StringResources.Ejecutar)
                                params.Add(ADVANCED_PARAMS.SCREEN_CALIBRATION, ADVANCED_PARAMS.SCREEN_CALIBRATION)

                                ' Recuperación: Permitir Triggers Echo por UDP
                                enableUDPTriggerEcho = fsBool2YesNo(neoConfig.deviceInfo.enableUDPTriggerEcho)
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE, My.Resources.StringResources.HabilitarEcoTriggersUDP, enableUDPTriggerEcho, Nothing)
                                params.Add(ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE, ADVANCED_PARAMS.UDP_TRIGGERS_ECHO_ENABLE)

                                ' Recuperación: OverridesPA y control volumen excepción VA.
                                enableOverridesWithPAMics = fsBool2YesNo(neoConfig.deviceInfo.enableOverrideWithPAMics)
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE, My.Resources.StringResources.HabilitarOverridesYVolumenVAConMicrofonosPA, enableOverridesWithPAMics, Nothing)
                                params.Add(ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE, ADVANCED_PARAMS.PA_MICS_OVERRIDES_ENABLE)

                                systemBeepDisabled = fsBool2YesNo(neoConfig.deviceInfo.Disable_system_beep)
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE, My.Resources.StringResources.DeshabilitarPitidoDelSistema, systemBeepDisabled, Nothing)
                                params.Add(ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE, ADVANCED_PARAMS.SYSTEM_BEEP_DISABLE)

                                ' Salvapantalla - habilitar
                                Dim screen As sT_SCREEN_SAVER_CONFIG

                                screen = neoConfig.deviceInfo.ScreenSaver
                                ' The screensaver rows are read from NeoConfig rather than from
                                ' the values hGui_NeoScreensaverEditValues last sent.
                                If screen.enable Then
                                    strValue = My.Resources.StringResources.Si
                                Else
                                    strValue = My.Resources.StringResources.No
                                End If
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREENSAVER_ENABLE, My.Resources.StringResources.SalvapantallasActivar, strValue, Nothing)
                                params.Add(ADVANCED_PARAMS.SCREENSAVER_ENABLE, ADVANCED_PARAMS.SCREENSAVER_ENABLE)

                                ' Salvapantalla -  Nivel de brillo alto
                                strValue = screen.hiLevel.ToString
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREENSAVER_HIGH, My.Resources.StringResources.SalvapantallasNivelBrilloAlto, strValue, Nothing)
                                params.Add(ADVANCED_PARAMS.SCREENSAVER_HIGH, ADVANCED_PARAMS.SCREENSAVER_HIGH)

                                ' Salvapantalla -  Nivel de brillo bajo
                                strValue = screen.loLevel.ToString
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.SCREENSAVER_LOW, My.Resources.StringResources.SalvapantallasNivelBrilloBajo, strValue, Nothing)
                                params.Add(ADVANCED_PARAMS.SCREENSAVER_LOW, ADVANCED_PARAMS.SCREENSAVER_LOW)

                                ' Modo Bus ZALROVIO
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ZALROVIO_BUS_MODE, My.Resources.StringResources.ACSIbusMode, zalrovioBusMode, Nothing)
                                params.Add(ADVANCED_PARAMS.ZALROVIO_BUS_MODE, ADVANCED_PARAMS.ZALROVIO_BUS_MODE)

                                ' Supervisión enlace audio
                                isEnabledAudioLinkSupervision = fsBool2YesNo(neoConfig.deviceInfo.enableAudioLinkSupervision)
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, My.Resources.StringResources.HabilitarSupervisionEnlaceAudio, isEnabledAudioLinkSupervision, Nothing)
                                params.Add(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION)

                                ' The loop-supervision row appears only in NEOplus projects. CBool
                                ' makes any nonzero disable value count as disabled, which is
                                ' shown as No.
                                If General.Sistema.isNeoPlusProject Then
                                    ' Supervisión del bucle
                                    loopLinkSupervisionEnabled = fsBool2YesNo(Not CBool(neoConfig.deviceInfo.disableNetworkBackupLinkSupervision))
                                    clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B, My.Resources.StringResources.HabilitarSupervisionDeEnlaceBucle, loopLinkSupervisionEnabled, Nothing)
                                    params.Add(ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B, ADVANCED_PARAMS.ENABLE_LOOP_LINK_SUPERVISION_PORT_B)
                                End If
                            ElseIf Not IsNothing(neoDll) Then
                                ' Supervisión enlace audio
                                isEnabledAudioLinkSupervision = fsBool2YesNo(neoDll.NeoConfig.deviceInfo.enableAudioLinkSupervision)
                                ' Extension case: only the audio-link supervision row follows the
                                ' factory-reset row.
                                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pAddNeoInfoEntry(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, My.Resources.StringResources.HabilitarSupervisionEnlaceAudio, isEnabledAudioLinkSupervision, Nothing)
                                params.Add(ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION, ADVANCED_PARAMS.ENABLE_AUDIO_LINK_SUPERVISION)
                            End If

                        ' No rows are built under this filter, so pDataRefreshed receives an empty
                        ' params.
                        Case clsFormNEOadvanced.FILTERS.MANUFACTURER

                    End Select

                    neoConfig = Nothing
                End If

                ' params is cleared right after pDataRefreshed returns, so the view must take what
                ' it needs during that call; anything it keeps by reference ends up empty.
                clsNEOcGUI.frmMain.viewProps.viewNeoAdvanced.pDataRefreshed(params)
                clsNEOcGUI.pHideWaitDialog()

                params.Clear()
            End If
        End If

        ' Runs on every pass that held the mutex, including passes that rebuilt nothing, so the
        ' wait dialog is hidden either way; after a rebuild it is simply hidden twice.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub

' Error exit, doing the same cleanup as the normal exit.
L0:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub

End Module

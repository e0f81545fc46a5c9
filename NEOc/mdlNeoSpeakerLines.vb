''' <summary>
''' Drives the speaker-line view. The GUI handlers take the device selected in the view and turn the
''' view's channel id into a device line number. Each handler sends one setting to that device and,
''' if the result is not OK or the system is in Offline mode, flags the view for a rebuild. A
''' timer-driven retrieval routine holds a shared mutex for each pass. It rebuilds the rows from
''' stored configuration when the view is flagged, then reads live supervision data for every line
''' and writes each row's status text, impedance, deviation and color. Helper functions turn EOL
''' codes, impedance status bit flags, measured values and calibration states into those texts, and
''' the start and stop routines control the retrieval timer.
''' </summary>
Module mdlNeoSpeakerLines
#Region "MAIN INTERFACE"
    ''' <summary>
    ''' Row colors used by the retrieval routine: error states, OK states, and neutral for unknown,
    ''' pending, backup or offline rows.
    ''' </summary>
    Private ReadOnly cCOLOR_LINE_ERROR As Color = Color.OrangeRed
    Private ReadOnly cCOLOR_LINE_OK As Color = Color.Green
    Private ReadOnly cCOLOR_LINE_NEUTRAL As Color = Color.Black
    ''' <summary>
    ''' Sets EOL supervision for one line from the localized choice text eolSup. The text is matched
    ''' against resource strings: Ninguna/Ninguno sends (False, False), LineaA sends (True, False),
    ''' LineaB sends (False, True) and LineasAyB sends (True, True). Text that matches none of them
    ''' makes no device call.
    ''' </summary>
    Friend Sub hGui_SpeakerLineChangeEOL(ByVal devKey As String, _
                                         ByVal id As String, _
                                         ByVal eolSup As String)

        ' Created with New here because the Case Else path adds to it directly instead of
        ' receiving a collection from the device.
        Dim res As New Collection

        ' The target device always comes from the view's current selection, not from the devKey
        ' argument.
        Dim key As String = frmMain.viewProps.viewSpeakerLinesList.fsWhichDevice()
        Dim e As IEquipment = Nothing
        Dim refDev As MELDAREL.Device.NEO240EN = Nothing
        Dim lineNumber As UShort = 0

        If key IsNot Nothing AndAlso key <> String.Empty Then
            e = Sistema.getEquipment(key)
            ' This is an exact type comparison, so only NEO and NEOExtension instances get a
            ' device reference. For any other equipment refDev stays Nothing and nothing is sent.
            If e.GetType() Is GetType(NEO) Then
                refDev = CType(e, NEO).DLLReference
                lineNumber = CType(id, UShort)
            ElseIf e.GetType() Is GetType(NEOExtension) Then
                refDev = CType(e, NEOExtension).DLLReference
                ' Extensions number their lines from 1, while the view shows system-wide channel
                ' ids. For example, with FirstOutputChannelId 17, id "0018" gives 18 - 17 + 1 = 2.
                lineNumber = CType(id, UShort) _
                             - CType(e, NEOExtension).FirstOutputChannelId _
                             + 1
            End If

        End If

        If refDev IsNot Nothing Then
            Select Case eolSup
                ' Both resource forms of the "none" text are accepted, matching whichever one the
                ' view offers.
                Case My.Resources.StringResources.Ninguna, _
                     My.Resources.StringResources.Ninguno
                    res = refDev.foSetLineSupEOLEnable(lineNumber, False, False)

                Case My.Resources.StringResources.LineaA
                    res = refDev.foSetLineSupEOLEnable(lineNumber, True, False)

                Case My.Resources.StringResources.LineaB
                    res = refDev.foSetLineSupEOLEnable(lineNumber, False, True)

                Case My.Resources.StringResources.LineasAyB
                    res = refDev.foSetLineSupEOLEnable(lineNumber, True, True)

                Case Else
                    ' For an unrecognized choice, "3" is recorded as the state. It is then
                    ' compared with NEO_RESULT.OK exactly like a device result and handed to the
                    ' error dialog.
                    res.Add("state", "3")
            End Select


            ' A failed write, or Offline mode, marks the list for reload so the row is rebuilt from
            ' the stored configuration on the next timer tick.
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or _
                Sistema.WorkMode = Sys.WorkingMode.Offline Then

                frmMain.viewProps.viewSpeakerLinesList.pNeedDataRefresh()
            End If

            ' Runs for every result, successful or not; pShowErrorDialog receives the whole
            ' collection.
            pShowErrorDialog(res)
        End If

    End Sub

    ''' <summary>
    ''' Writes a nominal impedance for one line. IMP_VALUE_PARAM.A and B go to the branch setters;
    ''' MAIN or any other value goes to the whole-line setter. The line number is a Byte here, so
    ''' the channel id text must convert into the Byte range.
    ''' </summary>
    Friend Sub hGui_SpeakerLineChangeNomImp(ByVal devKey As String, _
                                            ByVal id As String, _
                                            ByVal imp As String, _
                                            ByVal param As Byte)
        ' No New is needed because every Select branch below assigns res from a device call.
        Dim res As Collection

        Dim key As String = frmMain.viewProps.viewSpeakerLinesList.fsWhichDevice()
        Dim e As IEquipment = Nothing
        Dim refDev As MELDAREL.Device.NEO240EN = Nothing
        Dim lineNumber As Byte = 0

        If key IsNot Nothing AndAlso key <> String.Empty Then

            e = Sistema.getEquipment(key)
            If e.GetType() Is GetType(NEO) Then
                refDev = CType(e, NEO).DLLReference
                lineNumber = CType(id, Byte)
            ElseIf e.GetType() Is GetType(NEOExtension) Then
                refDev = CType(e, NEOExtension).DLLReference
                ' Uses the same extension-relative numbering as the EOL handler: id -
                ' FirstOutputChannelId + 1.
                lineNumber = CType(id, Byte) - _
                             CType(e, NEOExtension).FirstOutputChannelId _
                             + 1
            End If

        End If

        If refDev IsNot Nothing Then

            Select Case param
                Case IMP_VALUE_PARAM.A
                    res = refDev.foSetNominalImpedanceA(lineNumber, imp)
                Case IMP_VALUE_PARAM.B
                    res = refDev.foSetNominalImpedanceB(lineNumber, imp)
                Case Else
                    res = refDev.foSetNominalImpedance(lineNumber, imp)
            End Select


            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or _
                Sistema.WorkMode = Sys.WorkingMode.Offline Then

                frmMain.viewProps.viewSpeakerLinesList.pNeedDataRefresh()

            End If

            pShowErrorDialog(res)
        End If

    End Sub

    ''' <summary>
    ''' Sets the impedance supervision mode of one line from the localized text val.
    ''' ImpMedSingleLine sends mode 1, ImpMedAyB sends 2, ImpMedClaseA sends 3, and Ninguna/Ninguno
    ''' send 0. These are the same texts the retrieval routine builds from the enable flags, so a
    ''' row shows a value the user can pick again.
    ''' </summary>
    Friend Sub hGui_SpeakerLineEnableImpSup(ByVal devKey As String, _
                                            ByVal id As String, _
                                            ByVal val As String)

        Dim res As New Collection

        Dim key As String = frmMain.viewProps.viewSpeakerLinesList.fsWhichDevice()
        Dim e As IEquipment = Nothing
        Dim refDev As MELDAREL.Device.NEO240EN = Nothing
        Dim lineNumber As Byte = 0

        If key IsNot Nothing AndAlso key <> String.Empty Then

            e = Sistema.getEquipment(key)
            If e.GetType() Is GetType(NEO) Then
                refDev = CType(e, NEO).DLLReference
            ElseIf e.GetType() Is GetType(NEOExtension) Then
                refDev = CType(e, NEOExtension).DLLReference
            End If

        End If

        If refDev IsNot Nothing Then

            ' The line number is computed only after refDev is known: when no device is selected,
            ' e is Nothing and calling GetType on it would fail.
            If e.GetType() Is GetType(NEO) Then
                lineNumber = CType(id, Byte)
            ElseIf e.GetType() Is GetType(NEOExtension) Then
                lineNumber = CType(id, Byte) - _
                             CType(e, NEOExtension).FirstOutputChannelId _
                             + 1
            End If

            ' foSetLineSupervisionMode takes the mode first and the line number second, unlike the
            ' EOL and impedance setters.
            Select Case val
                Case My.Resources.StringResources.ImpMedAyB
                    res = refDev.foSetLineSupervisionMode(CByte(2), lineNumber)
                Case My.Resources.StringResources.ImpMedClaseA
                    res = refDev.foSetLineSupervisionMode(CByte(3), lineNumber)
                Case My.Resources.StringResources.ImpMedSingleLine
                    res = refDev.foSetLineSupervisionMode(CByte(1), lineNumber)
                Case My.Resources.StringResources.Ninguna, _
                     My.Resources.StringResources.Ninguno
                    res = refDev.foSetLineSupervisionMode(CByte(0), lineNumber)
                Case Else
                    res.Add("state", "3")
            End Select

            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or _
                Sistema.WorkMode = Sys.WorkingMode.Offline Then

                frmMain.viewProps.viewSpeakerLinesList.pNeedDataRefresh()
            End If

            pShowErrorDialog(res)
        End If

    End Sub

    ''' <summary>
    ''' Turns line protection on or off for one line. The line number is derived as in the other
    ''' single-line handlers.
    ''' </summary>
    Friend Sub hGui_SpeakerLineEnableImpSupProt(ByVal devKey As String, _
                                            ByVal id As String, _
                                            ByVal val As Boolean)
        Dim res As New Collection

        Dim key As String = frmMain.viewProps.viewSpeakerLinesList.fsWhichDevice()
        Dim e As IEquipment = Nothing
        Dim refDev As MELDAREL.Device.NEO240EN = Nothing
        Dim lineNumber As Byte = 0

        If key IsNot Nothing AndAlso key <> String.Empty Then

            e = Sistema.getEquipment(key)
            If e.GetType() Is GetType(NEO) Then
                refDev = CType(e, NEO).DLLReference
            ElseIf e.GetType() Is GetType(NEOExtension) Then
                refDev = CType(e, NEOExtension).DLLReference
            End If

        End If

        If refDev IsNot Nothing Then

            If e.GetType() Is GetType(NEO) Then
                lineNumber = CType(id, Byte)
            ElseIf e.GetType() Is GetType(NEOExtension) Then
                lineNumber = CType(id, Byte) - _
                             CType(e, NEOExtension).FirstOutputChannelId _
                             + 1
            End If


            ' val is passed first and the line number second, following the argument order of
            ' foSetLineProtectEnable.
            res = refDev.foSetLineProtectEnable(val, lineNumber)

            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or _
                Sistema.WorkMode = Sys.WorkingMode.Offline Then

                frmMain.viewProps.viewSpeakerLinesList.pNeedDataRefresh()
            End If

            pShowErrorDialog(res)
        End If

    End Sub

    ''' <summary>
    ''' Starts impedance calibration of several lines in one device call. The ids are converted to
    ''' device line numbers in the given order. Under On Error Resume Next, a statement that raises
    ''' is skipped and execution continues with the next one.
    ''' </summary>
    Friend Sub hGui_CalibrateSpeakerLinesImpedance(ByVal devKey As String, _
                                                   ByVal ids As String())


        On Error Resume Next
        Dim res As New Collection

        Dim key As String = frmMain.viewProps.viewSpeakerLinesList.fsWhichDevice()
        Dim e As IEquipment = Nothing
        Dim refDev As MELDAREL.Device.NEO240EN = Nothing

        ' Starts empty and grows by one slot per id. With an empty ids array the loop never runs
        ' and the device is called with an empty array.
        Dim lines() As Byte = {}

        ' Calibration is refused in Offline mode with a warning. Nothing is sent.
        If Sistema.WorkMode = Sys.WorkingMode.Offline Then
            foShowOkDialog(My.Resources.StringResources.SistemaNoEnlazado, _
                           STR_APP_NAME, clsFrmDialog.Image.Warning)
        Else

            If key IsNot Nothing Then
                If key <> String.Empty Then
                    e = Sistema.getEquipment(key)
                    If e.GetType() Is GetType(NEO) Then
                        refDev = CType(e, NEO).DLLReference
                    ElseIf e.GetType() Is GetType(NEOExtension) Then
                        refDev = CType(e, NEOExtension).DLLReference
                    End If
                End If
            End If

            If refDev IsNot Nothing Then
                For i As Integer = 0 To ids.Length - 1
                    ' ReDim Preserve keeps the earlier entries while extending the array up to
                    ' index i, so lines ends up with ids.Length entries.
                    ReDim Preserve lines(i)
                    If e.GetType() Is GetType(NEO) Then
                        lines(i) = CType(ids(i), Byte)
                    ElseIf e.GetType() Is GetType(NEOExtension) Then
                        lines(i) = CType(ids(i), Byte) - _
                                      CType(e, NEOExtension).FirstOutputChannelId _
                                      + 1
                    End If
                Next

                ' No refresh is flagged here. The retrieval loop reports each line's progress on
                ' its next passes through zCalibrationState.
                res = refDev.foSetCalibrateLines(lines)
                pShowErrorDialog(res)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies lower and upper impedance tolerances to the selected device. The hardware minimum
    ''' and maximum already cached in its configuration are resent unchanged. The routine then
    ''' restarts the refresh with a wait dialog.
    ''' </summary>
    Friend Sub hGui_SpeakerLinesImpedanceTolerance(ByVal devKey As String, _
                                                   ByVal lowerZtol As UShort, _
                                                   ByVal upperZtol As UShort)

        On Error Resume Next
        Dim res As New Collection

        Dim key As String = frmMain.viewProps.viewSpeakerLinesList.fsWhichDevice()
        Dim e As IEquipment = Nothing
        Dim refDev As MELDAREL.Device.NEO240EN = Nothing

        If key IsNot Nothing Then
            If key <> String.Empty Then
                e = Sistema.getEquipment(key)
                If e.GetType() Is GetType(NEO) Then
                    refDev = CType(e, NEO).DLLReference
                ElseIf e.GetType() Is GetType(NEOExtension) Then
                    refDev = CType(e, NEOExtension).DLLReference
                End If
            End If
        End If

        If refDev IsNot Nothing Then
            ' zHWMin and zHWMax come from the cached NeoConfig, so they hold whatever was last
            ' stored there.
            res = refDev.foSetLineZMeasConfig(refDev.NeoConfig.ampSupervisionConfig.zHWMin, _
                                              refDev.NeoConfig.ampSupervisionConfig.zHWMax, _
                                              lowerZtol, _
                                              upperZtol)
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or _
                Sistema.WorkMode = Sys.WorkingMode.Offline Then

                frmMain.viewProps.viewSpeakerLinesList.pNeedDataRefresh()

            End If
            pShowErrorDialog(res)

            ' Called whatever the write result was, so the wait dialog always appears and the
            ' retrieval timer is started again.
            hGui_SpeakerLinesStartRefresh(My.Resources.StringResources.ActualizandoLineasDeAltavoces)
        End If

    End Sub

    ''' <summary>
    ''' Shows a wait dialog, asks the active controller for supervision data, then starts the
    ''' retrieval timer. The retrieval routine hides the dialog, either after rebuilding the list or
    ''' at its exit point.
    ''' </summary>
    Friend Sub hGui_SpeakerLinesStartRefresh(ByVal waitTxt As String)
        pShowWaitDialog(waitTxt, STR_APP_NAME)

        ' Only the "state" entry of the returned collection is compared with API_RESULT.OK. When
        ' it is not OK the data request is skipped, but the timer is still started.
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            ' Passes 100 to foGetAmpSupervisionData; the per-line loop of the retrieval routine
            ' later passes 1.
            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foGetAmpSupervisionData(100)
        End If

        tmrNEOSpeakerLinesDataRetrieval.Start()
    End Sub

    Friend Sub hGui_SpeakerLinesStopRefresh()
        ' Only stops the timer; the view's rows and its refresh flag are left as they are.
        tmrNEOSpeakerLinesDataRetrieval.Stop()
    End Sub


    ''' <summary>
    ''' Runs one refresh pass for the selected device. When the view is flagged, it first rebuilds
    ''' every row from stored configuration. On every pass that gets past the checks, it then reads
    ''' each line's live status and updates the row's texts and color. All exits after the mutex is
    ''' taken go through Exit_point.
    ''' </summary>
    Friend Sub hAPI_NEOSpeakerLinesDataRetrieval()
        ' With On Error Resume Next, a statement that raises is skipped. Execution keeps going
        ' down to Exit_point, where the mutex is released.
        On Error Resume Next

        ' Waits at most 100 ms for the shared mutex. If another operation holds it, the pass is
        ' skipped outright, without reaching Exit_point, because there is nothing to release.
        If Not mutProcessingOther.WaitOne(100) Then Exit Sub

        Dim res As Collection = fcCheckNeoMasterAvailable()

        If res("state") <> API_RESULT.OK Then GoTo Exit_point

        ' The view must exist and be visible; otherwise the pass ends without reading device data.
        If frmMain.viewProps.viewSpeakerLinesList Is Nothing Then GoTo Exit_point
        If Not frmMain.viewProps.viewSpeakerLinesList.fbIsVisible Then GoTo Exit_point

        Dim key As String = frmMain.viewProps.viewSpeakerLinesList.fsWhichDevice()
        Dim e As IEquipment = Nothing
        Dim refDev As MELDAREL.Device.NEO240EN = Nothing
        Dim output_count As Integer = 0
        ' m is the active controller. Output names are read from its zone map even when an
        ' extension is selected.
        Dim m As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        Dim backupCh As Boolean = False

        If key IsNot Nothing Then
            If key <> String.Empty Then
                e = Sistema.getEquipment(key)
                If e.GetType() Is GetType(NEO) Then
                    refDev = CType(e, NEO).DLLReference
                    output_count = CType(e, NEO).OutputCount
                ElseIf e.GetType() Is GetType(NEOExtension) Then
                    refDev = CType(e, NEOExtension).DLLReference
                    output_count = CType(e, NEOExtension).OutputCount
                End If
            End If
        End If

        If refDev Is Nothing Then GoTo Exit_point

        ' When neoUpdateOther is set, this pass only flags the view and clears the flag, so the
        ' rebuild happens on the next pass. The status loop below still runs now.
        If neoUpdateOther Then

            frmMain.viewProps.viewSpeakerLinesList.pNeedDataRefresh()
            neoUpdateOther = False

        ElseIf frmMain.viewProps.viewSpeakerLinesList.fbNeedDataRefresh Then

            ' Collects the keys of the rows written in this pass and hands them to pDataRefreshed.
            Dim nuevaData As New Collection

            Dim id As String = String.Empty
            Dim output_name As String = String.Empty
            Dim output_chk As String = String.Empty
            Dim output_zMeas As Boolean = False
            Dim output_abMode As Boolean = False
            Dim output_classAMode As Boolean = False
            Dim output_protect As Boolean = False
            Dim output_eolSup As String = String.Empty
            Dim output_eolSupA As Boolean = False
            Dim output_eolSupB As Boolean = False

            backupCh = False
            ' Set when any per-line enable array is Nothing. Those rows are written with False,
            ' and the view is flagged again at the end so the next pass rebuilds them.
            Dim abort As Boolean = False

            If e.GetType() Is GetType(NEO) Then
                ' The tolerance fields come from the selected device's cached configuration on
                ' every rebuild.
                frmMain.viewProps.viewSpeakerLinesList.pUpdateZTolerance(CType(e, NEO).DLLReference.NeoConfig.ampSupervisionConfig.zLowerTolerance, _
                                                                         CType(e, NEO).DLLReference.NeoConfig.ampSupervisionConfig.zUpperTolerance)
            Else
                frmMain.viewProps.viewSpeakerLinesList.pUpdateZTolerance(CType(e, NEOExtension).DLLReference.NeoConfig.ampSupervisionConfig.zLowerTolerance, _
                                                                         CType(e, NEOExtension).DLLReference.NeoConfig.ampSupervisionConfig.zUpperTolerance)
            End If

            ' i runs from 1 to output_count, and every per-line config array is indexed at i - 1.
            For i As Integer = 1 To output_count

                ' Main-unit ids are i as four digits, e.g. 5 gives "0005". Extension ids add
                ' FirstOutputChannelId - 1, e.g. first channel 17 and i = 2 give "0018".
                If e.GetType() Is GetType(NEO) Then
                    id = String.Format("{0:0000}", i)
                    backupCh = refDev.NeoConfig.zm.outputs(i - 1).isBackupCh
                Else
                    id = String.Format("{0:0000}", i + CType(e, NEOExtension).FirstOutputChannelId - 1)
                    ' Extensions read the backup flag from zm_ex, indexed by the local line
                    ' number, not by the system-wide id.
                    backupCh = refDev.NeoConfig.zm_ex.outputs(i - 1).isBackupCh
                End If

                If e.GetType() Is GetType(NEO) Then
                    output_name = m.DLLReference.NeoConfig.zm.outputs(i - 1).name
                Else
                    ' Extension names are stored in the controller's zm outputs at the system-wide
                    ' position. FirstOutputChannelId + i - 2 is the zero-based index of channel
                    ' FirstOutputChannelId + i - 1, e.g. first 17 and i = 1 give index 16.
                    output_name = m.DLLReference.NeoConfig.zm.outputs(CType(e, NEOExtension).FirstOutputChannelId + i - 2).name
                End If


                output_eolSupA = refDev.NeoConfig.lineSupervisor.eol(i - 1).enableA
                output_eolSupB = refDev.NeoConfig.lineSupervisor.eol(i - 1).enableB
                ' Inverse of the mapping in hGui_SpeakerLineChangeEOL: both flags give LineasAyB,
                ' one flag gives its own letter, and neither gives Ninguna.
                If (output_eolSupA And output_eolSupB) Then
                    output_eolSup = My.Resources.StringResources.LineasAyB
                ElseIf output_eolSupA Then
                    output_eolSup = My.Resources.StringResources.LineaA
                ElseIf output_eolSupB Then
                    output_eolSup = My.Resources.StringResources.LineaB
                Else
                    output_eolSup = My.Resources.StringResources.Ninguna
                End If

                ' Each of the four enable arrays is checked for Nothing. A missing one shows as
                ' False and sets abort.
                If refDev.NeoConfig.ampSupervisionConfig.lineZmeasEnable IsNot Nothing Then
                    output_zMeas = refDev.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)
                Else
                    output_zMeas = False
                    abort = True
                End If

                If refDev.NeoConfig.ampSupervisionConfig.lineProtectEnable IsNot Nothing Then
                    output_protect = refDev.NeoConfig.ampSupervisionConfig.lineProtectEnable(i - 1)
                Else
                    output_protect = False
                    abort = True
                End If

                If refDev.NeoConfig.ampSupervisionConfig.lineAbModeEnable IsNot Nothing Then
                    output_abMode = refDev.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                Else
                    output_abMode = False
                    abort = True
                End If

                If refDev.NeoConfig.ampSupervisionConfig.lineClassAModeEnable IsNot Nothing Then
                    output_classAMode = refDev.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)
                Else
                    output_classAMode = False
                    abort = True
                End If

                ' ImpMedClaseA takes priority over ImpMedAyB when both mode flags are set. With
                ' measurement off the text is Ninguna, whatever the mode flags say.
                If output_zMeas And output_classAMode Then
                    output_chk = My.Resources.StringResources.ImpMedClaseA
                ElseIf output_zMeas And output_abMode Then
                    output_chk = My.Resources.StringResources.ImpMedAyB
                ElseIf output_zMeas Then
                    output_chk = My.Resources.StringResources.ImpMedSingleLine
                Else
                    output_chk = My.Resources.StringResources.Ninguna
                End If

                ' Writes the configuration columns of this row. The status, impedance and color
                ' columns are filled by the second loop.
                frmMain.viewProps.viewSpeakerLinesList.pAddSpeakerLinesListEntry(id, output_name, _
                                                                                 output_chk, _
                                                                                 output_protect, _
                                                                                 refDev.NeoConfig.ampSupervisionConfig.zNominal(i - 1), _
                                                                                 refDev.NeoConfig.ampSupervisionConfig.zNominalA(i - 1), _
                                                                                 refDev.NeoConfig.ampSupervisionConfig.zNominalB(i - 1), _
                                                                                 output_eolSup, _
                                                                                 backupCh)

                ' Key and value are the id without leading zeros, e.g. "0018" becomes "18".
                nuevaData.Add(CInt(id).ToString, CInt(id).ToString)

            Next

            ' pDataRefreshed receives the keys written in this pass. The wait dialog is hidden
            ' before nuevaData is cleared.
            frmMain.viewProps.viewSpeakerLinesList.pDataRefreshed(nuevaData)

            pHideWaitDialog()

            nuevaData.Clear()

            ' Flagging again when abort is set leads to another rebuild on the next pass.
            If abort Then
                frmMain.viewProps.viewSpeakerLinesList.pNeedDataRefresh()
            End If

        End If

        Dim _str_linea As String = String.Empty
        Dim _str_linea_dev As String = String.Empty
        Dim _str_error_supEol As String = String.Empty
        Dim _str_error_supimp As String = String.Empty
        Dim _str_createString_error_supImp As String = String.Empty
        Dim _str_status As String = String.Empty
        Dim _str_id As String = String.Empty
        Dim _bLineEnabled As Boolean = False
        Dim _bLineZMeasEnab As Boolean = False
        Dim _bLineABEnab As Boolean = False
        Dim _bLineClassAEnab As Boolean = False
        Dim _color As System.Drawing.Color = cCOLOR_LINE_NEUTRAL

        ' Runs on every pass, whether or not a rebuild happened, and updates each line's live
        ' status. Every text and flag is reset at the start of each iteration.
        For i As Integer = 1 To output_count

            _str_linea = String.Empty
            _str_linea_dev = String.Empty
            _str_error_supEol = String.Empty
            _str_error_supimp = String.Empty
            _str_createString_error_supImp = String.Empty
            _str_status = String.Empty
            _str_id = String.Empty
            _bLineEnabled = False
            _bLineZMeasEnab = False
            _bLineABEnab = False
            _bLineClassAEnab = False

            If e.GetType() Is GetType(NEO) Then
                _str_id = String.Format("{0:0000}", i)
                backupCh = refDev.NeoConfig.zm.outputs(i - 1).isBackupCh
            Else
                _str_id = String.Format("{0:0000}", i + CType(e, NEOExtension).FirstOutputChannelId - 1)
                backupCh = refDev.NeoConfig.zm_ex.outputs(i - 1).isBackupCh
            End If

            ' Read before the Online check, so the measurement flag is sent even for an offline
            ' device, whose status texts stay empty.
            _bLineZMeasEnab = refDev.NeoConfig.ampSupervisionConfig.lineZmeasEnable(i - 1)

            If refDev.Online Then

                ' Requests fresh supervision data before each line's values are read from
                ' ampSupervisionData.
                refDev.foGetAmpSupervisionData(1)

                _str_error_supEol = fsGetSpeakerLineEOLSupervisionStatus(refDev.NeoConfig.lineSupervisor.eol(i - 1).statusA, _
                                                                         refDev.NeoConfig.lineSupervisor.eol(i - 1).statusB)
                _bLineABEnab = refDev.NeoConfig.ampSupervisionConfig.lineAbModeEnable(i - 1)
                _bLineClassAEnab = refDev.NeoConfig.ampSupervisionConfig.lineClassAModeEnable(i - 1)


                ' _bLineEnabled is passed ByRef and comes back True only when both branches report
                ' protected. The measure call below receives it and then leaves the impedance and
                ' deviation texts empty.
                _str_error_supimp = fsGetSpeakerLineImpedanceSupervisionStatus(
                                        _bLineZMeasEnab,
                                        _bLineABEnab,
                                        _bLineClassAEnab,
                                        refDev.ampSupervisionData.ch(i - 1).statusFlags,
                                        refDev.ampSupervisionData.ch(i - 1).statusAbFlags,
                                        refDev.NeoConfig.deviceInfo.etxFwVer,
                                        _bLineEnabled
                                        )

                ' The Boolean result is discarded. _str_linea and _str_linea_dev receive the
                ' impedance and deviation texts by reference.
                Call fsGetSpeakerLineImpedanceMeasureResult(
                                    _bLineZMeasEnab,
                                    _bLineEnabled,
                                    refDev.ampSupervisionData.ch(i - 1).accuracy,
                                    refDev.ampSupervisionData.ch(i - 1).zSense_mean,
                                    refDev.NeoConfig.ampSupervisionConfig.zNominal(i - 1),
                                    _str_linea,
                                    _str_linea_dev
                                    )

                ' When zCalibrationState is Nothing, no calibration text is produced and the
                ' impedance or EOL status is used instead.
                If refDev.NeoConfig.ampSupervisionConfig.zCalibrationState IsNot Nothing Then
                    _str_createString_error_supImp = fsGetSpeakerLineCalibrationResult(refDev.NeoConfig.ampSupervisionConfig.zCalibrationState(i - 1))
                End If

                ' Priority for the shown status: calibration result first, then impedance
                ' supervision text, then EOL text, otherwise neutral.
                If _str_createString_error_supImp <> String.Empty Then

                    ' Out-of-range and CalibracionLineaMedidaNoCoherente results are errors,
                    ' CalibracionLineaOK is green, and waiting, in-progress or other texts are
                    ' neutral.
                    Select Case _str_createString_error_supImp
                        Case My.Resources.StringResources.CalibracionLineaMedidaNoCoherente
                            _color = cCOLOR_LINE_ERROR

                        Case My.Resources.StringResources.CalibracionLineaEnCurso
                            _color = cCOLOR_LINE_NEUTRAL

                        Case My.Resources.StringResources.CalibracionLineaFueraRangoVI
                            _color = cCOLOR_LINE_ERROR

                        Case String.Empty
                            _color = cCOLOR_LINE_NEUTRAL

                        Case My.Resources.StringResources.CalibracionLineaOK
                            _color = cCOLOR_LINE_OK

                        Case My.Resources.StringResources.CalibracionLineaFueraRangoA
                            _color = cCOLOR_LINE_ERROR

                        Case My.Resources.StringResources.CalibracionLineaFueraRangoAB
                            _color = cCOLOR_LINE_ERROR

                        Case My.Resources.StringResources.CalibracionLineaFueraRangoB
                            _color = cCOLOR_LINE_ERROR

                        Case My.Resources.StringResources.CalibracionLineaEnEspera
                            _color = cCOLOR_LINE_NEUTRAL

                        Case Else
                            _color = cCOLOR_LINE_NEUTRAL

                    End Select

                    ' Status layout: the CalibracionResultado label, a colon, a line break, then
                    ' the calibration text.
                    _str_status = My.Resources.StringResources.CalibracionResultado & ":" & vbCrLf & _str_createString_error_supImp

                ElseIf _str_error_supimp <> String.Empty Then
                    ' An exact EstadoSupImpLineaOk text is green and EstadoSupImpLineaUnknown is
                    ' neutral. Any other text is red, unless it contains the OK text twice.
                    If _str_error_supimp = My.Resources.StringResources.EstadoSupImpLineaOk Then
                        _color = cCOLOR_LINE_OK
                    ElseIf _str_error_supimp = My.Resources.StringResources.EstadoSupImpLineaUnknown Then
                        _color = cCOLOR_LINE_NEUTRAL
                    ElseIf UBound(Split(_str_error_supimp, My.Resources.StringResources.EstadoSupImpLineaOk)) = 2 Then
                        _color = cCOLOR_LINE_OK
                    Else
                        _color = cCOLOR_LINE_ERROR
                    End If

                    _str_status = _str_error_supimp

                ElseIf _str_error_supEol <> String.Empty Then
                    ' The EOL text is green only when it is exactly the Ok resource; any Fallo
                    ' text is red.
                    If _str_error_supEol = My.Resources.StringResources.Ok Then
                        _color = cCOLOR_LINE_OK
                    Else
                        _color = cCOLOR_LINE_ERROR
                    End If

                    _str_status = _str_error_supEol
                Else

                    _color = cCOLOR_LINE_NEUTRAL

                End If
            End If


            ' A backup channel overrides whatever status and color were computed above.
            If backupCh Then
                _str_status = My.Resources.StringResources.EstadoSupImpEsBkpCh
                _color = cCOLOR_LINE_NEUTRAL
            End If

            ' Sends this line's results to the view; for an offline device the texts are empty.
            frmMain.viewProps.viewSpeakerLinesList.pUpdateLineStatusAndImpMeas( _
                                        _str_id, _
                                        _bLineZMeasEnab, _
                                        _str_linea, _
                                        _str_linea_dev, _
                                        _str_status, _
                                        _color)

        Next

' Reached only after the mutex was taken, so the release always pairs with the earlier WaitOne.
' The wait dialog is hidden here even when no rebuild took place.
Exit_point:
        pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Combines the EOL codes of branches A and B into one text. Both 0, or 0 with 3 on the other
    ''' side, give the Ok resource. Both 3 give an empty string, which the retrieval loop treats as
    ''' no EOL status. Any other pair gives the Fallo text plus a letter for each branch whose code
    ''' is 1, 2 or 4.
    ''' </summary>
    Friend Function fsGetSpeakerLineEOLSupervisionStatus(ByVal statusA As MELDAREL.Device.NEO240EN.EOL_STATUS_CODES,
                                                         ByVal statusB As MELDAREL.Device.NEO240EN.EOL_STATUS_CODES
                                ) As String
        Dim strReturn As String = String.Empty

        ' The codes are compared as plain numbers, so enum names play no part in the result.
        If (statusA = 0 And statusB = 0) Or (statusA = 0 And statusB = 3) Or (statusA = 3 And statusB = 0) Then
            strReturn = My.Resources.StringResources.Ok
        ElseIf (statusA = 3 And statusB = 3) Then
            strReturn = String.Empty
        Else
            strReturn = My.Resources.StringResources.Fallo
            ' Example: statusA = 1 and statusB = 0 give Fallo followed by " " and letraA. A
            ' failing pair with a code outside 1, 2 and 4 on a branch adds no letter for that
            ' branch.
            If statusA = 4 Then
                strReturn = strReturn & " " & My.Resources.StringResources.letraA
            ElseIf statusA = 1 Then
                strReturn = strReturn & " " & My.Resources.StringResources.letraA
            ElseIf statusA = 2 Then
                strReturn = strReturn & " " & My.Resources.StringResources.letraA
            End If
            If statusB = 4 Then
                strReturn = strReturn & " " & My.Resources.StringResources.letraB
            ElseIf statusB = 1 Then
                strReturn = strReturn & " " & My.Resources.StringResources.letraB
            ElseIf statusB = 2 Then
                strReturn = strReturn & " " & My.Resources.StringResources.letraB
            End If

        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Builds the impedance supervision text from statusFlags (whole line) and statusABFlags (per
    ''' branch). The layout depends on the mode: single line, A/B or class A. With measurement off
    ''' it returns an empty string. Within each group of checks a later match overwrites an earlier
    ''' one, so the condition tested last has the highest priority.
    ''' </summary>
    Friend Function fsGetSpeakerLineImpedanceSupervisionStatus( _
                                            ByVal bZMeas As Boolean,
                                            ByVal bZMeasAB As Boolean,
                                            ByVal bZMeasClassA As Boolean,
                                            ByVal statusFlags As UShort,
                                            ByVal statusABFlags As UShort,
                                            ByVal etxFwVer As UShort,
                                            ByRef bLineProtected As Boolean) As String
        Dim strReturn As String = String.Empty
        Dim strA As String = String.Empty
        Dim strB As String = String.Empty
        Dim bSemaforo As Boolean = True
        Dim strError As String = String.Empty
        Dim bLineAProtected As Boolean = False
        Dim bLineBProtected As Boolean = False
        Dim bErrorDetected As Boolean = False

        ' Reset first because the argument is ByRef; only the A/B and class A paths can set it
        ' True, and only when both branches are protected.
        bLineProtected = False

        ' Single-line mode: statusFlags alone decides the text.
        If bZMeas And Not bZMeasAB And Not bZMeasClassA Then
            '    statusFlags.0            OFF '0x0001(Fault condition on Line eol responses)
            '    statusFlags.1            OFF '0x0002(Wrong pre - injection settling time.NOT taken into accountNEO 2.117???)
            '    statusFlags.2            OFF '0x0004(Wrong post - injection settling time.NOT taken into accountNEO 2.117???)
            '    statusFlags.3            OFF

            '    statusFlags.4            ON '0x0010(Invalid Z measurement)
            '    statusFlags.5            OFF '0x0020(CONC LC01 ChA)
            '    statusFlags.6            OFF '0x0040(CONC LC01 ChB)
            '    statusFlags.7            OFF '0x0080(Ok)

            If (statusFlags And &HF0) = Nothing Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaUnknown
            End If

            ' Tested in the order invalid, CA, CC, OK, so the last matching bit wins. For example,
            ' statusFlags &H90 has both &H10 and &H80 set and gives EstadoSupImpLineaOk.
            If (statusFlags And &H10) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaInvalid

            End If

            If (statusFlags And &H20) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaCA

            End If

            If (statusFlags And &H40) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaCC

            End If

            If (statusFlags And &H80) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaOk
            End If

            ' When etxFwVer is above &H7F, bits &H200, &H100 and &H4000 are also read and override
            ' the texts above in that order. For example, statusFlags &H4080 gives
            ' EstadoSupImpLineaProtected.
            If etxFwVer > &H7F Then
                If statusFlags And &H200 Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaFalloCalib
                End If

                If (statusFlags And &H100) Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaIndeterminado
                End If

                If (statusFlags And &H4000) Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaProtected
                End If
            End If

            If strReturn = String.Empty Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaUnknown
            End If

        ElseIf bZMeas And bZMeasAB Then

            '    statusABFlags.0 = OFF'0x00001(Supervision Line A ON / OFF)
            '    statusABFlags.1 = OFF'0x00002(Line A protected)
            '    statusABFlags.2 = OFF' 0x00004(Not always used to identify if a line is protected by other Output Channel's impedance measure. Used instead on NEO systems with enhanced protection features)
            '    statusABFlags.3 = OFF
            '    statusABFlags.4 = OFF
            '    statusABFlags.5 = OFF
            '    statusABFlags.6 = OFF
            '    statusABFlags.7 = OFF

            '    statusABFlags.8 = OFF'0x00100(Supervision Line B ON / OFF)
            '    statusABFlags.9 = OFF'0x00200(Line B protected)
            '    statusABFlags.10 = OFF' 0x00400(Not always used to identify if a line is protected by other Output Channel's impedance measure. Used instead on NEO systems with enhanced protection features)
            '    statusABFlags.11 = OFF
            '    statusABFlags.12 = OFF
            '    statusABFlags.13 = OFF
            '    statusABFlags.14 = OFF
            '    statusABFlags.15 = OFF

            If (statusFlags And &HF0) = Nothing Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaUnknown
                bSemaforo = False
            End If

            ' In A/B mode, bSemaforo decides whether per-branch text is built. It is cleared when
            ' no bit in &HF0 is set, or when indeterminate. Invalid or calibration failure set
            ' bErrorDetected.
            If (statusFlags And &H10) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaInvalid
                bErrorDetected = True
            End If

            ' Per-branch text is built only when etxFwVer is above &H7F. Otherwise the result is
            ' whatever the whole-line checks set, which is empty for statusFlags &H80, and the
            ' caller then falls back to the EOL status.
            If etxFwVer > &H7F Then
                If statusFlags And &H200 Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaFalloCalib
                    bErrorDetected = True
                End If

                If (statusFlags And &H100) Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaIndeterminado
                    bSemaforo = False
                End If

                If bZMeas Then
                    If strReturn = String.Empty Then
                        strReturn = My.Resources.StringResources.EstadoSupImpLineaUnknown
                    End If
                End If


                If bSemaforo Then
                    strA = String.Empty
                    strB = String.Empty
                    bLineProtected = False

                    ' Branch A reads &H80, &H40, &H20, &H10 and then &H2; branch B reads &H800,
                    ' &H400, &H200, &H100 and then &H4. The last match wins, so protected beats
                    ' invalid, invalid beats CA, CA beats CC, and CC beats OK.
                    If (statusABFlags And &H80) Then
                        strA = My.Resources.StringResources.EstadoSupImpLineaOk
                    End If

                    If (statusABFlags And &H40) Then
                        strA = My.Resources.StringResources.EstadoSupImpLineaCC
                    End If

                    If (statusABFlags And &H20) Then
                        strA = My.Resources.StringResources.EstadoSupImpLineaCA
                    End If

                    If (statusABFlags And &H10) Then
                        strA = My.Resources.StringResources.EstadoSupImpLineaInvalid
                    End If

                    If (statusABFlags And &H2) Then
                        strA = My.Resources.StringResources.EstadoSupImpLineaProtected
                        bLineAProtected = True
                    End If

                    If (statusABFlags And &H800) Then
                        strB = My.Resources.StringResources.EstadoSupImpLineaOk
                    End If

                    If (statusABFlags And &H400) Then
                        strB = My.Resources.StringResources.EstadoSupImpLineaCC
                    End If

                    If (statusABFlags And &H200) Then
                        strB = My.Resources.StringResources.EstadoSupImpLineaCA
                    End If

                    If (statusABFlags And &H100) Then
                        strB = My.Resources.StringResources.EstadoSupImpLineaInvalid
                    End If


                    If (statusABFlags And &H4) Then
                        strB = My.Resources.StringResources.EstadoSupImpLineaProtected
                        bLineBProtected = True
                    End If


                    ' Whole-line protection requires both branches to be protected; a single
                    ' protected branch leaves it False.
                    bLineProtected = bLineAProtected And bLineBProtected
                    If strA = String.Empty Then
                        strA = My.Resources.StringResources.EstadoSupImpLineaUnknown
                    End If

                    If strB = String.Empty Then
                        strB = My.Resources.StringResources.EstadoSupImpLineaUnknown
                    End If


                    ' With a whole-line error, only protected branches are appended under the
                    ' error text. Without one, the text is replaced by two lines, e.g.
                    ' "EstadoSupImpBranchA: OK", line break, "EstadoSupImpBranchB: OK".
                    If bErrorDetected Then
                        If bLineAProtected Then
                            strReturn = strReturn & vbCrLf & My.Resources.StringResources.EstadoSupImpBranchA & ": " & strA
                        End If
                        If bLineBProtected Then
                            strReturn = strReturn & vbCrLf & My.Resources.StringResources.EstadoSupImpBranchB & ": " & strB
                        End If
                    Else
                        strReturn = My.Resources.StringResources.EstadoSupImpBranchA & ": " & strA & _
                                    vbCrLf & _
                                    My.Resources.StringResources.EstadoSupImpBranchB & ": " & strB
                    End If


                End If
            End If


        ElseIf bZMeas And bZMeasClassA Then

            '    statusABFlags.0 = OFF'0x00001(NEO2.117 => Backup channel is ON(curcuit ON).NEO2.116 => Not Used)
            '    statusABFlags.1 = OFF'0x00002(Line A protected)
            '    statusABFlags.2 = OFF
            '    statusABFlags.3 = OFF
            '    statusABFlags.4 = OFF
            '    statusABFlags.5 = OFF
            '    statusABFlags.6 = OFF
            '    statusABFlags.7 = OFF

            '    statusABFlags.8 = OFF'0x00100(NEO2.116 => Supervision Line A ON / OFF.NEO2.117 => Not Used)
            '    statusABFlags.9 = OFF'0x00200(Line B protected)
            '    statusABFlags.10 = OFF
            '    statusABFlags.11 = OFF
            '    statusABFlags.12 = OFF
            '    statusABFlags.13 = OFF
            '    statusABFlags.14 = OFF
            '    statusABFlags.15 = OFF

            bSemaforo = False

            ' Class A mode uses the same whole-line texts as single-line mode. Per-branch
            ' protection lines are added only when etxFwVer is above &H7F and &H4000 is set.
            If (statusFlags And &HF0) = Nothing Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaUnknown
            End If

            If (statusFlags And &H10) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaInvalid
            End If

            If (statusFlags And &H20) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaCA

            End If

            If (statusFlags And &H40) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaCC

            End If

            If (statusFlags And &H80) Then
                strReturn = My.Resources.StringResources.EstadoSupImpLineaOk
            End If

            If etxFwVer > &H7F Then
                If statusFlags And &H200 Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaFalloCalib
                End If

                If (statusFlags And &H100) Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaIndeterminado
                End If

                If (statusFlags And &H4000) Then
                    bSemaforo = True
                End If

                ' The EstadoSupImpLineaBackupActive text goes on a new line after the status
                ' already chosen.
                If (statusABFlags And &H1) Then
                    strReturn = strReturn & vbCrLf & My.Resources.StringResources.EstadoSupImpLineaBackupActive
                End If


                If strReturn = String.Empty Then
                    strReturn = My.Resources.StringResources.EstadoSupImpLineaUnknown
                End If


                If bSemaforo Then
                    strA = String.Empty
                    strB = String.Empty
                    bLineProtected = False

                    If (statusABFlags And &H2) Then
                        bLineAProtected = True
                    End If

                    If (statusABFlags And &H4) Then
                        bLineBProtected = True
                    End If


                    bLineProtected = bLineAProtected And bLineBProtected

                    ' With both branches protected the text becomes: status, line break, branch A
                    ' protected, line break, branch B protected. With only one protected, its line
                    ' follows a single break.
                    If (bLineAProtected Or bLineBProtected) Then
                        strReturn = strReturn & vbCrLf
                    End If

                    If bLineAProtected Then
                        strReturn = strReturn & My.Resources.StringResources.EstadoSupImpBranchA & ": " & My.Resources.StringResources.EstadoSupImpLineaProtected
                    End If

                    If (bLineAProtected And bLineBProtected) Then
                        strReturn = strReturn & vbCrLf
                    End If

                    If bLineBProtected Then
                        strReturn = strReturn & My.Resources.StringResources.EstadoSupImpBranchB & ": " & My.Resources.StringResources.EstadoSupImpLineaProtected
                    End If

                End If
            End If
        Else
            ' Measurement off gives no impedance status, and the retrieval loop then uses the EOL
            ' status.
            strReturn = String.Empty

        End If


        Return strReturn

    End Function

    ''' <summary>
    ''' Fills zSense with the mean measured impedance to one decimal, and zSenseDev with the signed
    ''' deviation from zNominal in whole percent, rounded away from zero. Returns False only when an
    ''' exception is caught, in which case both outputs are cleared.
    ''' </summary>
    Friend Function fsGetSpeakerLineImpedanceMeasureResult( _
                                    ByVal lineZmeasEnable As Boolean, _
                                    ByVal lineProtectionActive As Boolean, _
                                    ByVal accuracy As Single, _
                                    ByVal zSense_mean As Single, _
                                    ByVal zNominal As UShort, _
                                    ByRef zSense As String, _
                                    ByRef zSenseDev As String _
                                ) As Boolean
        Dim bRes As Boolean = True

        zSense = String.Empty
        zSenseDev = String.Empty

        Try

            lineZmeasEnable = True

            ' Values are produced only when lineProtectionActive is False and accuracy is
            ' positive; otherwise both outputs stay empty.
            If Not lineProtectionActive AndAlso lineZmeasEnable AndAlso accuracy > 0 Then

                ' Infinity and NaN get their own texts. The range test below is False for both,
                ' since NaN comparisons are False and infinity is not below Single.MaxValue, so
                ' zSenseDev stays empty for them.
                If Single.IsInfinity(zSense_mean) Then
                    zSense = My.Resources.StringResources.Infinito
                ElseIf Single.IsNaN(zSense_mean) Then
                    zSense = My.Resources.StringResources.NaN
                Else
                    zSense = zSense_mean.ToString("F1")
                End If

                If lineZmeasEnable And zSense_mean > 0 And zSense_mean < Single.MaxValue Then

                    ' A zero nominal has no deviation: zSenseDev becomes a single space and the
                    ' division below is skipped.
                    If zNominal = 0 Then zSenseDev = " " : GoTo Skip_fsZMeasResult

                    ' Example: measured 105.3 against nominal 100 gives 100 * 5.3 / 100 = 5.3.
                    Dim deviationPct As Double = 100 * (zSense_mean - zNominal) / zNominal

                    If deviationPct >= 0 Then

                        ' 5.3 converts to 5, which is below 5.3, so 6 is used and the text is
                        ' "+6%". Exactly 5.0 stays "+5%". Convert.ToInt32 rounds halves to even,
                        ' so 5.5 already gives 6 and is not raised further.
                        If deviationPct > Convert.ToInt32(deviationPct) Then deviationPct = Convert.ToInt32(deviationPct) + 1
                        zSenseDev = "+" & Convert.ToInt32(deviationPct).ToString & "%"
                    Else

                        ' Mirror of the positive case: -5.3 converts to -5, which is above -5.3,
                        ' so -6 is used and the text is "-6%". The minus sign comes from ToString.
                        If deviationPct < Convert.ToInt32(deviationPct) Then deviationPct = Convert.ToInt32(deviationPct) - 1
                        zSenseDev = Convert.ToInt32(deviationPct).ToString & "%"
                    End If
                Else

                    zSenseDev = String.Empty
                End If
Skip_fsZMeasResult:

            Else
                'SIN satisfacer las condiciones iniciales:
                zSense = String.Empty

                zSenseDev = String.Empty

            End If


        Catch ex As Exception
            zSense = String.Empty
            zSenseDev = String.Empty
            bRes = False
        End Try

        Return bRes

    End Function

    ''' <summary>
    ''' Maps calibration state codes to resource texts: 1 CalibracionLineaEnEspera, 2
    ''' CalibracionLineaEnCurso, 3 CalibracionLineaFueraRangoAB, 4 CalibracionLineaFueraRangoA, 5
    ''' CalibracionLineaFueraRangoB, 6 CalibracionLineaMedidaNoCoherente, 7
    ''' CalibracionLineaFueraRangoVI and 8 CalibracionLineaOK. Code 0 and unlisted codes give an
    ''' empty string, which the retrieval loop treats as no calibration result.
    ''' </summary>
    Friend Function fsGetSpeakerLineCalibrationResult( _
                                    ByVal zCalibrationState As UShort) As String
        Dim strReturn As String = String.Empty
        Try
            Select Case zCalibrationState
                Case 6
                    strReturn = My.Resources.StringResources.CalibracionLineaMedidaNoCoherente

                Case 2
                    strReturn = My.Resources.StringResources.CalibracionLineaEnCurso

                Case 7
                    strReturn = My.Resources.StringResources.CalibracionLineaFueraRangoVI

                Case 0
                    strReturn = String.Empty

                Case 8
                    strReturn = My.Resources.StringResources.CalibracionLineaOK

                Case 4
                    strReturn = My.Resources.StringResources.CalibracionLineaFueraRangoA

                Case 3
                    strReturn = My.Resources.StringResources.CalibracionLineaFueraRangoAB

                Case 5
                    strReturn = My.Resources.StringResources.CalibracionLineaFueraRangoB

                Case 1
                    strReturn = My.Resources.StringResources.CalibracionLineaEnEspera

                Case Else

            End Select

        Catch ex As Exception
            strReturn = String.Empty
        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Selects which nominal impedance hGui_SpeakerLineChangeNomImp writes. A and B go to the
    ''' branch setters, and MAIN goes to the whole-line setter.
    ''' </summary>
    Friend Enum IMP_VALUE_PARAM As Byte
        MAIN = 0
        A = 1
        B = 2
    End Enum

#End Region

End Module

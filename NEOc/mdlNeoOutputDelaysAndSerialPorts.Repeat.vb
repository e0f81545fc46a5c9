' Two modules serve the GUI views that show and edit NEO output delays and NEO serial port
' settings. Each start routine shows a wait dialog and starts a timer, and each stop routine stops
' it. The timer-driven retrieval routines share the mutProcessingOther mutex and the
' neoUpdateOther flag, so the two never fill their views at the same time, and whichever one runs
' first after the flag is set clears it. A retrieval rebuilds its view only when the master is
' available, the view is visible and the view reports it needs data, then hands the added keys to
' pDataRefreshed. The edit routines convert GUI strings to bytes or combo indices, send them
' through the device's DLL reference, show the returned error collection and flag the view so a
' later tick reloads it.
Option Explicit On

Module mdlNeoOutputDelays

    ''' <summary>Captures a refresh request for the output delays and enables execution of the
    ''' tmrNEOOutputDelays delegate.</summary>
    ''' <param name="waitTxt">Dialog showed while reading parameters from NEO.</param>
    Friend Sub hGui_NeoOutputDelaysStartRefresh(ByVal waitTxt As String)
        ' The dialog stays up until a timer tick gets the mutex and reaches pHideWaitDialog in
        ' hAPI_NeoOutputDelaysDataRetrieval; a tick that fails to get the mutex leaves it showing.
        Call clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        Call tmrNEOOutputDelays.Start()
    End Sub

    ''' <summary>Done to avert possible need to force reads that mess with normal
    ''' view refresh triggering</summary>
    Friend Sub hGui_NeoOutputDelaysStopRefresh()
        Call tmrNEOOutputDelays.Stop()
    End Sub

    ''' <summary>
    ''' Sends one byte per delay string to the device behind devKey. Nothing happens when devKey is
    ''' Nothing or empty, or when its equipment is not exactly a NEOExtension. CByte raises an
    ''' exception for non-numeric text or values outside 0–255, and this routine does not catch it.
    ''' </summary>
    Friend Sub hGui_NeoSetOutputDelays(ByVal devKey As String, ByVal delays() As String)

        Dim equip As IEquipment = Nothing
        Dim dllRef As MELDAREL.Device.NEO240EN = Nothing
        Dim delaysBytes(-1) As Byte

        'We must have a key, we must be able to retrieve an object from the key
        'and that object must be a NEOExtension
        If devKey IsNot Nothing AndAlso devKey <> String.Empty Then
            equip = General.Sistema.getEquipment(devKey)
            ' The runtime types are compared exactly, so an object whose type derives from
            ' NEOExtension does not qualify and the routine does nothing.
            If equip.GetType Is GetType(NEOExtension) Then
                dllRef = CType(equip, NEOExtension).DLLReference
            End If
        End If

        If dllRef IsNot Nothing Then
            If delays IsNot Nothing Then
                ' delaysBytes starts as an empty array, so when delays is Nothing zero bytes are
                ' sent. For example, {"10","250"} becomes {10,250}, while "300" overflows CByte.
                ReDim delaysBytes(delays.Length - 1)
                For i As Integer = 0 To delaysBytes.Length - 1
                    delaysBytes(i) = CByte(delays(i))
                Next i
            End If

            Dim err As Collection
            err = dllRef.foSetOutputsDelays(delaysBytes)

            ' make sure that view will be refreshed
            clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pCloseOutputDelaysEditor()
            ' The editor is closed before the error dialog is shown, and err is passed on
            ' unchanged.
            pShowErrorDialog(err, "")

            ' A reload is requested only in online mode; in other modes the view keeps its current
            ' entries.
            If General.Sistema.WorkMode = Sys.WorkingMode.MODE_ONLINE Then
                clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pNeedDataRefresh()
            End If
        End If

    End Sub

    ''' <summary>Retrieves the current output delays</summary>
    ''' <remarks>Original date: 2017-09-07</remarks>
    Friend Sub hAPI_NeoOutputDelaysDataRetrieval()

        ' Any runtime error jumps to localError, which hides the dialog and releases the mutex so
        ' later ticks are not blocked.
        On Error GoTo localError

        ' This waits at most 100 ms for the mutex shared with the serial ports retrieval. If the
        ' mutex is busy, the tick is skipped entirely and the next tick tries again.
        If Not mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If

        Dim apiRes As Collection
        apiRes = fcCheckNeoMasterAvailable()
        If apiRes("state") = API_RESULT.OK Then 'if master is even available
            If clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays IsNot Nothing Then
                If clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.fbIsVisible Then 'if this view is visible
                    Dim devKey As String = clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.fsWhichDevice
                    Dim equip As IEquipment = Nothing
                    Dim dllRef As MELDAREL.Device.NEO240EN = Nothing
                    Dim outputId As UShort = 0
                    Dim outputName As String = String.Empty
                    Dim outputDels As Integer = 0

                    'make sure we actually have something here
                    If devKey IsNot Nothing AndAlso devKey <> String.Empty Then
                        equip = General.Sistema.getEquipment(devKey)
                        If equip.GetType Is GetType(NEOExtension) Then
                            dllRef = CType(equip, NEOExtension).DLLReference
                        End If
                    End If

                    If dllRef IsNot Nothing Then
                        Dim dataOnDate = dllRef.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ALL_VERSIONS)
                        ' neoUpdateOther forces a single refresh. Clearing it here means the
                        ' serial ports retrieval will not also see it. It is only checked once a
                        ' device reference has been found.
                        If neoUpdateOther Then
                            clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pNeedDataRefresh()
                            neoUpdateOther = False
                        End If
                        ' The list is rebuilt only when the view asks for data; otherwise control
                        ' falls through to hide the dialog and release the mutex.
                        If clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.fbNeedDataRefresh Then
                            Dim keys As New Collection
                            Dim DELAY = dllRef.NeoConfig.adau.outputDelay
                            ' When valueMs is Nothing, no entries are added, but pDataRefreshed is
                            ' still called with an empty key collection.
                            If DELAY.valueMs IsNot Nothing Then
                                For i As Integer = 0 To CType(equip, NEOExtension).OutputCount - 1
                                    ' Output ids are FirstOutputChannelId plus the loop index:
                                    ' first id 5 and i = 2 give 7. The name comes from
                                    ' outputs(outputId - 1) of the CTRL_NEO_1 equipment, not from
                                    ' the device selected by devKey.
                                    outputId = CType(CType(equip, NEOExtension).FirstOutputChannelId + i, UShort)
                                    outputName = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.CTRL_NEO_1).DLLReference.NeoConfig.zm.outputs(outputId - 1).name
                                    ' This is a ceiling division by 24. valueMs 50 gives 50 \ 24 =
                                    ' 2 with remainder 2, so the result is 3; valueMs 48 gives
                                    ' exactly 2.
                                    outputDels = DELAY.valueMs(i) \ 24
                                    If (DELAY.valueMs(i) Mod 24) > 0 Then
                                        outputDels += 1
                                    End If
                                    ' The displayed id is padded to four digits (7 becomes
                                    ' "0007"), while the collection key below uses the unpadded
                                    ' "7".
                                    Call clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pAddListEntry(CType(outputId, String).PadLeft(4, "0"c),
                                                                                                        outputName,
                                                                                                        DELAY.valueMs(i).ToString,
                                                                                                        outputDels.ToString)
                                    keys.Add(CType(outputId, String), CType(outputId, String))
                                Next i
                            End If
                            ' The view receives the ids added in this pass. The dialog is hidden
                            ' here and again at the common exit.
                            Call clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pDataRefreshed(keys)
                            Call clsNEOcGUI.pHideWaitDialog()
                            keys.Clear()
                            DELAY = Nothing
                        End If
                    End If
                End If
            End If
        End If

        ' Every path that acquired the mutex reaches this point and hides the dialog, even if
        ' nothing was refreshed. Releasing the mutex lets the other retrieval routine take it on
        ' its next tick.
        Call clsNEOcGUI.pHideWaitDialog()
        Call mutProcessingOther.ReleaseMutex()

        ' Leaving here keeps the normal path out of localError, which would release the mutex a
        ' second time.
        Exit Sub

localError:
        ' The error path does the same cleanup as the normal exit, so a failed read does not leave
        ' the dialog open or the mutex held.
        Call clsNEOcGUI.pHideWaitDialog()
        Call mutProcessingOther.ReleaseMutex()
    End Sub


End Module

Module mdlNeoSerialPorts

    ''' <summary>Sent as arguments of SERIAL_PORT in API_SET_PARAMETER request</summary>
    ''' <remarks>original date: 2017-08-31</remarks>
    Friend Enum SERIAL_PORT_PARAMS As Integer
        ''' <summary>
        ''' The implicit values run from 0 (VCC special mode) to 8 (VA mode). Enum.GetValues returns
        ''' them in value order, so this order fixes the row order and key order in the serial ports
        ''' view.
        ''' </summary>
        SERIAL_PORT_PA_VCC_SPECIAL_MODE
        SERIAL_PORT_PA_BAUDRATE
        SERIAL_PORT_PA_PARITY
        SERIAL_PORT_PA_STOP_BITS
        SERIAL_PORT_PA_MODE
        SERIAL_PORT_VA_BAUDRATE
        SERIAL_PORT_VA_PARITY
        SERIAL_PORT_VA_STOP_BITS
        SERIAL_PORT_VA_MODE
    End Enum

    ''' <summary>
    ''' Each string is mapped to its index in the matching combo option array: VA or PA arrays for
    ''' mode and baud rate, and shared arrays for parity and stop bits. The indices are sent as
    ''' bytes. If any string is not found, nothing is sent, but the view is still flagged for
    ''' refresh when visible.
    ''' </summary>
    Friend Sub hGui_NeoSerialPortsEditParameter(ByVal portVA As Boolean, ByVal serialMode As String, ByVal baud_rate As String, ByVal parity As String, ByVal stopBits As String)
        Dim retFC As Collection
        retFC = fcCheckNeoMasterAvailable()
        'here, as for the VCC, we have to verify the pre conditions to have access to Error Management
        If retFC("state") = API_RESULT.OK Then
            Dim indSerialMode As Integer = -1
            Dim indBaud_rate As Integer = -1
            Dim indParity As Integer = -1
            Dim indStopBits As Integer = -1
            If portVA Then
                indSerialMode = Array.IndexOf(COMBO_OPS_SERIAL_PORT_MODE_VA, serialMode)
                indBaud_rate = Array.IndexOf(COMBO_OPS_SERIAL_PORT_BAUDRATE_VA, baud_rate)
            Else
                indSerialMode = Array.IndexOf(COMBO_OPS_SERIAL_PORT_MODE_PA, serialMode)
                indBaud_rate = Array.IndexOf(COMBO_OPS_SERIAL_PORT_BAUDRATE_PA, baud_rate)
            End If
            indParity = Array.IndexOf(COMBO_OPS_SERIAL_PORT_PARITY, parity)
            indStopBits = Array.IndexOf(COMBO_OPS_SERIAL_PORT_STOPBITS, stopBits)

            ' Array.IndexOf returns -1 for a missing string, so all four lookups must succeed
            ' before anything is sent.
            If indSerialMode >= 0 And indBaud_rate >= 0 And indParity >= 0 And indStopBits >= 0 Then

                ' Get the equipment associated with NEO Master device = key = CTRL_NEO_1
                Dim NEOEquip As IEquipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.CTRL_NEO_1)

                ' Collection returned for callup relayed to true NEO master address
                retFC.Clear()

                retFC.Add(API_RESULT.OK, "state")

                ' execute function in the NEO Master
                retFC = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.CTRL_NEO_1).DLLReference.foSetSerialPortConfig(portVA, CByte(indSerialMode), CByte(indBaud_rate), CByte(indParity), CByte(indStopBits + 1), False)
                ' The collection returned by the device call is the one shown; the values added
                ' just before are replaced by this assignment.
                pShowErrorDialog(retFC, "")

            End If
            ' The view is flagged even when a lookup failed and nothing was sent, so it re-reads
            ' the values the device currently holds.
            If clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fbIsVisible Then
                clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pNeedDataRefresh()
            End If
        End If

    End Sub

    ''' <summary>Captures a refresh request for the serial ports and enables execution of the
    ''' tmrNEOSerialPortsDataRetrieval delegate.</summary>
    ''' <param name="waitTxt">Dialog showed while reading parameters from NEO.</param>
    Friend Sub hGui_NeoNeoSerialPortsStartRefresh(ByVal waitTxt As String)
        ' As with output delays, the dialog stays until a retrieval tick gets the mutex and hides
        ' it.
        Call clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        Call tmrNEOSerialPortsDataRetrieval.Start()
    End Sub

    ''' <summary>Done to avert possible need to force reads that mess with normal
    ''' view refresh triggering</summary>
    Friend Sub hGui_NeoSerialPortsStopRefresh()
        Call tmrNEOSerialPortsDataRetrieval.Stop()
    End Sub

    ''' <summary>Retrieves the current serial port parameters</summary>
    ''' <remarks>Original date: 2017-09-07</remarks>
    Friend Sub hAPI_NeoSerialPortsDataRetrieval()

        On Error GoTo localError

        ' This uses the same mutex and 100 ms limit as the output delays retrieval; a busy mutex
        ' skips the tick without hiding the dialog.
        If Not mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If

        Dim apiRes As Collection
        apiRes = fcCheckNeoMasterAvailable()
        If apiRes("state") = API_RESULT.OK Then 'if master is even available
            If clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts IsNot Nothing Then
                If clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fbIsVisible Then 'if this view is visible
                    ' This consumes the same neoUpdateOther flag as the output delays retrieval.
                    ' It is checked here before any device lookup.
                    If neoUpdateOther Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pNeedDataRefresh()
                        neoUpdateOther = False
                    End If
                    If clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fbNeedDataRefresh Then
                        Dim keys As New Collection
                        ' Unlike the output delays path, the device is looked up only after the
                        ' view has asked for data, and its type must be exactly NEO.
                        Dim devKey As String = clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fsWhichDevice
                        Dim equip As IEquipment = Nothing
                        Dim neoEquip As NEO = Nothing
                        'make sure we actually have something here
                        If devKey IsNot Nothing AndAlso devKey <> String.Empty Then
                            equip = General.Sistema.getEquipment(devKey)
                            If equip.GetType Is GetType(NEO) Then
                                neoEquip = CType(equip, NEO)
                            End If
                        End If
                        ' When the equipment is not a NEO, no entries are added, but
                        ' pDataRefreshed is still called with an empty key collection.
                        If neoEquip IsNot Nothing Then
                            'cfg obtained from NEO
                            Dim cfg = neoEquip.DLLReference.NeoConfig
                            Dim mode As String = String.Empty
                            ' Each enum value adds one entry, keyed by prop converted to String.
                            ' Values read from the device config are used as indices into the same
                            ' combo arrays the edit routine searches, so a stored index turns back
                            ' into its displayed text. An index outside an array raises an error
                            ' handled at localError, which skips pDataRefreshed.
                            For Each prop In [Enum].GetValues(GetType(SERIAL_PORT_PARAMS))
                                Select Case prop
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_VCC_SPECIAL_MODE
                                        ' VCC special mode is shown as workingInVccMode converted
                                        ' to text, not through a combo array, and
                                        ' hGui_NeoSerialPortsEditParameter sends no value for it.
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.VCCModoEspecial,
                                                   CType(neoEquip.DLLReference.NeoConfig.serialPorts.PA.workingInVccMode, String),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_BAUDRATE
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.BaudRate,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_BAUDRATE_PA(neoEquip.DLLReference.NeoConfig.serialPorts.PA.baud_rate),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_PARITY
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.Paridad,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_PARITY(neoEquip.DLLReference.NeoConfig.serialPorts.PA.parity),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_STOP_BITS
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.BitsDeParada,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_STOPBITS(neoEquip.DLLReference.NeoConfig.serialPorts.PA.stopBits - &H1),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_MODE
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.Modo,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_MODE_PA(neoEquip.DLLReference.NeoConfig.serialPorts.PA.mode),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_BAUDRATE
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.BaudRate,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_BAUDRATE_VA(neoEquip.DLLReference.NeoConfig.serialPorts.VA.baud_rate),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_PARITY
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.Paridad,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_PARITY(neoEquip.DLLReference.NeoConfig.serialPorts.VA.parity),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_STOP_BITS
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.BitsDeParada,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_STOPBITS(neoEquip.DLLReference.NeoConfig.serialPorts.VA.stopBits - &H1),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                    Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_MODE
                                        clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(prop,
                                                   My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.Modo,
                                                   NEOc.COMBO_OPS_SERIAL_PORT_MODE_VA(neoEquip.DLLReference.NeoConfig.serialPorts.VA.mode),
                                                   Nothing)
                                        keys.Add(prop, CType(prop, String), Nothing, Nothing)
                                End Select
                            Next prop
                        End If
                        ' This runs even when no device was found, so the view is told the refresh
                        ' finished with whatever keys were added.
                        Call clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pDataRefreshed(keys)
                        Call clsNEOcGUI.pHideWaitDialog()
                        keys.Clear()
                    End If
                End If
            End If
        End If

        ' As in the delays routine, every path that acquired the mutex ends here, hiding the
        ' dialog and releasing the mutex for the next tick.
        Call clsNEOcGUI.pHideWaitDialog()
        Call mutProcessingOther.ReleaseMutex()

        ' This exit keeps the normal path from running localError and releasing the mutex twice.
        Exit Sub

localError:
        ' The error path repeats the cleanup so a failed read leaves neither the dialog nor the
        ' mutex held.
        Call clsNEOcGUI.pHideWaitDialog()
        Call mutProcessingOther.ReleaseMutex()
    End Sub


End Module

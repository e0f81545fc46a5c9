''' <summary>
''' Lets the user change the active controller's serial port settings and shows the current settings
''' of a chosen device in a view that refreshes on a timer. The edit path turns each display string
''' into its index in a combo option array and passes that index to foSetSerialPortConfig as the
''' matching enum value. The retrieval path reads NeoConfig.serialPorts and maps each stored value
''' back through the same arrays, so both directions depend on the arrays' order matching the enums.
''' Retrieval shares the mutProcessingOther mutex and the neoUpdateOther flag with the output delays
''' retrieval, so only one of them touches the interface at a time.
''' </summary>
Module mdlNeoSerialPorts

#Region "GUI Functions"

    Friend Sub hGui_NeoSerialPortsEditParameter(ByVal portVA As Boolean, ByVal serialMode As String, ByVal baud_rate As String, ByVal parity As String, ByVal stopBits As String)
        ' If the active controller is not available, nothing is sent and the view is not marked
        ' for refresh either.
        Dim fcRes As Collection = fcCheckNeoMasterAvailable()

        If (fcRes("state") = API_RESULT.OK) Then

            ' Array.IndexOf returns -1 when a string is not in its array, so -1 also marks a value
            ' that was not found.
            Dim iSerialMode As Integer = -1
            Dim iBaudRate As Integer = -1
            Dim iParity As Integer = -1
            Dim iStopBits As Integer = -1

            'buscamos los indices de los valores pasados por parametro para pasar los ID's que espera la API del NEO
            If (portVA) Then

                ' portVA picks the VA option arrays for mode and baud rate, and the PA arrays
                ' otherwise. Parity and stop bits use one array for both ports.
                iSerialMode = Array.IndexOf(COMBO_OPS_SERIAL_PORT_MODE_VA, serialMode)
                iBaudRate = Array.IndexOf(COMBO_OPS_SERIAL_PORT_BAUDRATE_VA, baud_rate)

            Else

                iSerialMode = Array.IndexOf(COMBO_OPS_SERIAL_PORT_MODE_PA, serialMode)
                iBaudRate = Array.IndexOf(COMBO_OPS_SERIAL_PORT_BAUDRATE_PA, baud_rate)

            End If

            iParity = Array.IndexOf(COMBO_OPS_SERIAL_PORT_PARITY, parity)
            iStopBits = Array.IndexOf(COMBO_OPS_SERIAL_PORT_STOPBITS, stopBits)

            'comprobamos los indices
            If ((iSerialMode >= 0) And (iBaudRate >= 0) And (iParity >= 0) And (iStopBits >= 0)) Then

                'obtenemos el equipo
                Dim foundEquip As IEquipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                ' fcRes is reset to an OK state here, but the next assignment replaces it with the
                ' collection returned by the device call.
                fcRes.Clear()
                fcRes.Add(API_RESULT.OK, "state")

                'si conseguimos el equipo
                fcRes = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetSerialPortConfig( _
                                    portVA, _
                                    CType(iSerialMode, MELDAREL.Device.NEO240EN.SERIAL_MODES), _
                                    CType(iBaudRate, MELDAREL.Device.NEO240EN.SERIAL_BAUD_RATES), _
                                    CType(iParity, MELDAREL.Device.NEO240EN.SERIAL_PARITY), _
                                    CType(iStopBits + 1, MELDAREL.Device.NEO240EN.SERIAL_STOP_BITS), _
                                    False)
                ' The result collection from foSetSerialPortConfig goes to pShowErrorDialog
                ' whatever its state.
                pShowErrorDialog(fcRes, "")


            End If

            ' refrescamos el ListView si está visible
            If (clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fbIsVisible) Then
                ' This runs whether or not every index was found, so a visible view rereads the
                ' device after any edit attempt.
                clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pNeedDataRefresh()

            End If

        End If

    End Sub

#End Region


#Region "API Functions"

    ''' <summary>
    ''' Each value is the key of a row in the view and of an entry in the refresh collection.
    ''' Enum.GetValues returns them sorted by value, so the numbering sets the row order: five PA
    ''' rows first, including the VCC special mode row, which has no VA counterpart, then four VA
    ''' rows.
    ''' </summary>
    Friend Enum SERIAL_PORT_PARAMS
        SERIAL_PORT_PA_VCC_SPECIAL_MODE = 0
        SERIAL_PORT_PA_BAUDRATE = 1
        SERIAL_PORT_PA_PARITY = 2
        SERIAL_PORT_PA_STOP_BITS = 3
        SERIAL_PORT_PA_MODE = 4
        SERIAL_PORT_VA_BAUDRATE = 5
        SERIAL_PORT_VA_PARITY = 6
        SERIAL_PORT_VA_STOP_BITS = 7
        SERIAL_PORT_VA_MODE = 8
    End Enum

    ''' <summary>
    ''' The wait dialog is shown before the timer starts. The retrieval routine hides it at the end
    ''' of each pass.
    ''' </summary>
    Friend Sub hGui_NeoNeoSerialPortsStartRefresh(ByVal waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOSerialPortsDataRetrieval.Start()
    End Sub

    ''' <summary>
    ''' Stopping the timer does not hide the wait dialog. It relies on the last retrieval pass
    ''' having hidden it.
    ''' </summary>
    Friend Sub hGui_NeoSerialPortsStopRefresh()
        tmrNEOSerialPortsDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Waits up to 100 ms for mutProcessingOther. If the mutex is not acquired, it returns without
    ''' releasing it. Every path after a successful wait releases it exactly once, either at the
    ''' normal end or in the error block, and hides the wait dialog.
    ''' </summary>
    Friend Sub hAPI_NeoSerialPortsDataRetrieval()
        'este timer se ejecuta sólo si hay conexión con el NEO y si el visualizador que lo usa está visible
        Dim serialPortsData As Collection

        ' From here on, any runtime error jumps to the error label so that the mutex held by this
        ' pass is still released.
        On Error GoTo tmrNEOSerialPorts_ERROR

        'comprobamos si estamos procesando otro evento que afecte a la interfaz
        If (Not mutProcessingOther.WaitOne(100)) Then
            Return
        End If

        'comprobamos la conexion con el NEO
        If (fcCheckNeoMasterAvailable()("state") = API_RESULT.OK) Then

            'comprobamos que el visualizador está visible
            If (clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fbIsVisible) Then


                ' A pending neoUpdateOther takes priority. On this pass the view is only marked
                ' stale and the flag is cleared, so the data itself is built on a later tick, once
                ' fbNeedDataRefresh reports true.
                If (neoUpdateOther) Then
                    'SI HACE FALTA ACTUALIZAR LOS DATOS DE LA INTERFAZ GRÁFICA 
                    'provocado por un proceso de edición o por un evento desconocido externo
                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pNeedDataRefresh()

                    neoUpdateOther = False

                ElseIf (clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fbNeedDataRefresh) Then
                    'NO SE HA LEIDO ANTES ESTA DATA o HAY CAMBIOS
                    'Preparo los datos para que se muestren en el formulario
                    serialPortsData = New Collection

                    'obtenemos el equipo
                    Dim devKey As String = clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.fsWhichDevice
                    ' Unlike the output delays retrieval, which expects NEOExtension, this path
                    ' accepts only equipment whose runtime type is exactly NEO. GetType Is
                    ' compares exact types, so a subclass of NEO is not accepted.
                    Dim genEquip As IEquipment = Nothing
                    Dim neoEquip As NEO = Nothing

                    'buscamos el dispositivo 
                    If (devKey IsNot Nothing AndAlso devKey <> String.Empty) Then

                        genEquip = General.Sistema.getEquipment(devKey)

                        If (genEquip.GetType Is GetType(NEO)) Then
                            neoEquip = CType(genEquip, NEO)
                        End If

                    End If

                    'si todo registradoy disponible
                    If (neoEquip IsNot Nothing) Then
                        Dim neoCfg As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG = neoEquip.DLLReference.NeoConfig

                        'AÑADIMOS LOS DATOS PARA EL VISUALIZADOR
                        For Each spp As SERIAL_PORT_PARAMS In [Enum].GetValues(GetType(SERIAL_PORT_PARAMS))
                            Select Case spp

                                ' The VCC special mode flag is shown as its converted string form,
                                ' not through a combo array.
                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_VCC_SPECIAL_MODE
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                                         My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.VCCModoEspecial, _
                                                                         CType(neoEquip.DLLReference.NeoConfig.serialPorts.PA.workingInVccMode, String), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                ' The stored baud rate is used as an index into the PA baud rate
                                ' array, which reverses the IndexOf mapping on the edit path.
                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_BAUDRATE
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.BaudRate, _
                                                         COMBO_OPS_SERIAL_PORT_BAUDRATE_PA(CType(neoEquip.DLLReference.NeoConfig.serialPorts.PA.baud_rate, Integer)), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_PARITY
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.Paridad, _
                                                         COMBO_OPS_SERIAL_PORT_PARITY(CType(neoEquip.DLLReference.NeoConfig.serialPorts.PA.parity, Integer)), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                ' Stop bits are stored one higher than their array index. The edit
                                ' path adds 1 and this line subtracts 1, so enum value 2 is shown
                                ' as COMBO_OPS_SERIAL_PORT_STOPBITS(1).
                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_STOP_BITS
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.BitsDeParada, _
                                                         COMBO_OPS_SERIAL_PORT_STOPBITS(CType(neoEquip.DLLReference.NeoConfig.serialPorts.PA.stopBits, Integer) - 1), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_PA_MODE
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSeriePA & " " & My.Resources.StringResources.Modo, _
                                                         COMBO_OPS_SERIAL_PORT_MODE_PA(CType(neoEquip.DLLReference.NeoConfig.serialPorts.PA.mode, Integer)), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                ' The VA rows use the VA mode and baud rate arrays. A VA value
                                ' indexed into a PA array would show the wrong text or fall
                                ' outside the array.
                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_BAUDRATE
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.BaudRate, _
                                                         COMBO_OPS_SERIAL_PORT_BAUDRATE_VA(CType(neoEquip.DLLReference.NeoConfig.serialPorts.VA.baud_rate, Integer)), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_PARITY
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.Paridad, _
                                                         COMBO_OPS_SERIAL_PORT_PARITY(CType(neoEquip.DLLReference.NeoConfig.serialPorts.VA.parity, Integer)), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                ' The same minus-one offset applies to VA stop bits as to PA stop
                                ' bits.
                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_STOP_BITS
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.BitsDeParada, _
                                                         COMBO_OPS_SERIAL_PORT_STOPBITS(CType(neoEquip.DLLReference.NeoConfig.serialPorts.VA.stopBits, Integer) - 1), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                                Case SERIAL_PORT_PARAMS.SERIAL_PORT_VA_MODE
                                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pAddNeoInfoEntry(spp, _
                                                         My.Resources.StringResources.PuertoSerieVA & " " & My.Resources.StringResources.Modo, _
                                                         COMBO_OPS_SERIAL_PORT_MODE_VA(CType(neoEquip.DLLReference.NeoConfig.serialPorts.VA.mode, Integer)), Nothing)

                                    'añadimos la señal a la colección 
                                    serialPortsData.Add(spp, spp, Nothing, Nothing)

                            End Select

                        Next

                    End If

                    ' If no NEO device was found for fsWhichDevice, the view still receives a
                    ' refresh, but with an empty collection.
                    clsNEOcGUI.frmMain.viewProps.viewNeoSerialPorts.pDataRefreshed(serialPortsData)

                    'ocultamos el splash
                    clsNEOcGUI.pHideWaitDialog()

                    'borramos la colección para el próximo refresco
                    serialPortsData.Clear()
                    ' The collection is emptied as soon as pDataRefreshed returns, so the view's
                    ' use of it has to finish within that call.
                    serialPortsData = Nothing

                End If

            End If

        End If

        'ocultamos el splash
        clsNEOcGUI.pHideWaitDialog()

        ' Exit Sub follows, so the normal path does not fall into the error block and release the
        ' mutex a second time.
        mutProcessingOther.ReleaseMutex()

        Exit Sub

' Hides the wait dialog and frees the mutex so that later timer ticks, and the other retrieval
' routines that share the mutex, can acquire it again.
tmrNEOSerialPorts_ERROR:
        'ocultamos el splash
        clsNEOcGUI.pHideWaitDialog()

        mutProcessingOther.ReleaseMutex()

    End Sub

#End Region

End Module

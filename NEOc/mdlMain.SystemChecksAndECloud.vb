' Turns controller and application call results into user-facing error text, and keeps the open
' project in step with what the active NEO controller reports. Reconciling covers ZALROVIO
' devices, VCC/PAZC devices and FlexNet extensions: it removes or adds project equipment and then
' refreshes the views once. Other routines request data refreshes, write master/backup settings,
' offer to correct the controller clock, and keep the recent-projects list in the exe
' configuration. The eCloud routines share module state: cloudConnActive, L4ToGrpcBridge,
' cloudCancellationSource and tmrCheckCloudConnLost. pInitECloud creates that state and
' pFinishECloud tears it down. Each check routine holds its own Static busy flag, so a nested call
' returns at once.
Imports System.Configuration
Imports System.Threading
Imports FireBaseClient
Imports MELDAREL.eCloud.L4ToGrpc
Imports MELDAREL.Device.NEO240EN

Imports log4net
Imports Microsoft.VisualBasic.CompilerServices

Partial Module mdlMain

#Region " Declarations "

#End Region

#Region " Errors "

#Region "API Calls"

#End Region

    ''' <summary>
    ''' Shows a warning dialog only when the result carries error text; an OK state shows nothing
    ''' and returns DialogResult.OK. A non-empty IP is put in front of the text, as "&lt;ip&gt; :
    ''' &lt;text&gt;".
    ''' </summary>
    Friend Function pShowErrorDialog(ByVal err As Collection, Optional ByVal IP As String = "") As DialogResult

        ' If reading the result throws (for example, a Collection with no "state" entry),
        ' execution moves on with sErrText still Nothing, so the Else branch returns OK and no
        ' dialog appears.
        On Error Resume Next

        Dim sErrText As String

        sErrText = fsGetErrorText(err)
        If sErrText IsNot Nothing Then

            If IP <> "" Then
                sErrText = IP & " : " & sErrText
            End If

            pShowErrorDialog = clsNEOcGUI.foShowOkDialog(sErrText, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
        Else
            pShowErrorDialog = DialogResult.OK
        End If

    End Function

    ''' <summary>
    ''' Text of a call result, read from its "state" entry: an API_RESULT of this program or a
    ''' NEO_RESULT of the unit. OK gives Nothing, so callers show no error. A code with no text of
    ''' its own gives the unknown-error text followed by the code.
    ''' </summary>
    Friend Function fsGetErrorText(ByVal err As Collection) As String
        ' CInt throws when the "state" entry is missing or is not numeric; callers that use On
        ' Error Resume Next absorb that.
        Dim state As Integer = CInt(err("state"))
        Select Case state
            ' Select Case compares plain integers and takes the first matching Case, so a number
            ' used by both API_RESULT and NEO_RESULT gets the text of whichever Case lists it
            ' first.
            Case API_RESULT.OK, NEO_RESULT.OK
                Return Nothing
            Case API_RESULT.NO_SYSTEM_CREATED
                Return My.Resources.StringResources.NoHaySistema
            Case API_RESULT.NO_SYSTEM_CONTROLLER_INSTALLED
                Return My.Resources.StringResources.ErrorControladorSistemaNoInstalado
            Case API_RESULT.NO_SYSTEM_CONTROLLER_LINKED, API_RESULT.NO_SYSTEM_LINKED
                Return My.Resources.StringResources.ErrorControladorSistemaNoEnlazado
            Case API_RESULT.NO_SYSTEM_CONTROLLER_CONNECTION
                Return My.Resources.StringResources.ErrorControladorSistemaNoConexion
            Case API_RESULT.REPORT_FILE_ERROR
                Return My.Resources.StringResources.ErrorGenerarInforme
            Case API_RESULT.REPORT_VIEWER_ERROR
                Return My.Resources.StringResources.ErrorMostrarInforme
            Case API_RESULT.ACTION_NOT_VALID_IN_OFFLINE_MODE
                Return My.Resources.StringResources.AccionNoPermitidaModoOffline
            Case API_RESULT.MISSING_PARAMETERS
                Return My.Resources.StringResources.ErrorFaltanParametros
            Case API_RESULT.SYSTEM_CONTROLLER_UPDATING
                Return My.Resources.StringResources.ActualizandoSistema
            Case API_RESULT.BACKUP_FILE_NOT_FOUND_IN_DEVICE
                Return My.Resources.StringResources.ErrorFicheroNoExiste
            Case API_RESULT.BACKUP_FILE_DOWNLOAD_TARGET_NOT_VALID
                Return My.Resources.StringResources.ErrorFicheroNoValido
            Case API_RESULT.ZALROVIO_DEVICE_NOT_FOUND
                Return My.Resources.StringResources.ErrorDispositivoACSInoEncontrado
            Case API_RESULT.ERROR_ENCODING_EQ_FILE
                Return My.Resources.StringResources.ErrorCodificandoFicheroEq
            Case API_RESULT.ERROR_PARAMETER_NOT_COMPATIBLE_WITH_FW_VER
                Return My.Resources.StringResources.ErrorVersionDeFirmwareNoCompatible
            Case API_RESULT.ERROR_DEVICE_SYNC_DATA
                Return My.Resources.StringResources.ErrorNoOnDate
            Case API_RESULT.ERROR_ECLOUD_DEVICE_HAS_NO_LINK
                Return My.Resources.StringResources.eCloudErrorNoExisteEnlaceEquipo
            Case API_RESULT.ERROR_ECLOUD_MODE_NOT_ACTIVE
                Return My.Resources.StringResources.eCloudModoNoActivo
            Case API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_WRONG
                Return My.Resources.StringResources.ErrorMasterBackupMasterIpMal
            Case API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_WRONG
                Return My.Resources.StringResources.ErrorMasterBackupBackupIpMal
            Case API_RESULT.ERROR_MASTER_BACKUP_BACKUP_NOT_CONNECTED
                Return My.Resources.StringResources.ErrorMasterBackupNoConexionBackup
            Case API_RESULT.ERROR_MASTER_BACKUP_BACKUP_IP_ALREADY_USED
                Return My.Resources.StringResources.ErrorMasterBackupBackupIpEnUso
            Case API_RESULT.ERROR_MASTER_BACKUP_MASTER_IP_ALREADY_USED
                Return My.Resources.StringResources.ErrorMasterBackupMasterIpEnUso
            Case API_RESULT.ERROR_MASTER_BACKUP_IPS_EQUAL
                Return My.Resources.StringResources.ErrorMasterBackupDireccionesIguales
            Case API_RESULT.ERROR_MASTER_CONTROLLER_ACTIVE_IS_BACKUP
                Return My.Resources.StringResources.ErrorMasterBackupControladorActivoEsBackup
            Case API_RESULT.ERROR_MASTER_BACKUP_WITH_NO_EXTENSIONS
                Return My.Resources.StringResources.ErrorMasterBackupSinExtensions
            Case API_RESULT.ERROR_VLAN_AUDIO_AND_DATA_CANT_BE_EQUAL
                Return My.Resources.StringResources.VlanErrorDatosAudioRepetido
            Case NEO_RESULT.ERR_NEO240EN_COMM_NO_COMMUNICATION, NEO_RESULT.CONN_ERR
                Return My.Resources.StringResources.ErrorEquipoNoConexion
            Case NEO_RESULT.NEO_TCP_NODATA
                Return My.Resources.StringResources.ErrorEquipoNoResponde
            Case NEO_RESULT.ERR_NEO240EN_FW_EMG, NEO_RESULT.EMERGENCY_MODE, NEO_RESULT.ERROR_command_denied_in_sys_emg, NEO_RESULT.ERROR_unavilable_in_sys_emg
                Return My.Resources.StringResources.ErrorNoPermitidoEnEMG
            Case NEO_RESULT.FUNC_NOT_AVAIL_BASE_DEVICE, NEO_RESULT.ERROR_command_denied_in_sys_fault
                Return My.Resources.StringResources.OperacionNoPermitida
            Case NEO_RESULT.EQK_NOT_RECOGNIZED
                Return My.Resources.StringResources.ErrorDispositivoNoExiste
            Case NEO_RESULT.cancelled
                Return My.Resources.StringResources.Cancelado
            Case NEO_RESULT.API_RESULT_NO_FILE
                Return My.Resources.StringResources.ErrorFicheroNoExiste
            Case NEO_RESULT.ERR_NEO240EN_COMM_NOT_ALLOWED_FORMAT, NEO_RESULT.WARNING_ERR_INVALID_FILE_PATH
                Return My.Resources.StringResources.ErrorFicheroNoValido
            Case NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG
                Return My.Resources.StringResources.ErrorNombreMuyLargo
            Case NEO_RESULT.WARNING_ERR_INVALID_DESCRIPTION_TOO_LONG
                Return My.Resources.StringResources.ErrorDescripcionMuyLarga
            Case NEO_RESULT.ERR_NEO240EN_INVALID_OPERANDS
                Return My.Resources.StringResources.ErrorOperandosInvalidos
            Case NEO_RESULT.FILE_MODEL_MISMATCH
                Return My.Resources.StringResources.ErrorFicheroFirmwareModeloIncorrecto
            Case Else
                ' For example, a state of 999 with no Case of its own gives the unknown-error text
                ' followed by " (999)".
                Return My.Resources.StringResources.ErrorDesconocido & " (" & state.ToString & ")"
        End Select
    End Function

#End Region

#Region " Neo "

    ''' <summary>
    ''' Raises the update flags for events, zones, presets, mics and other data. Every flag except
    ''' the presets one is written while holding the mutex paired with it.
    ''' </summary>
    Friend Sub pSystemOnDate()

        ' While the system is updating, nothing is flagged, and the request is not stored for
        ' later.
        If Sistema.SysStatus.SysUpdating Then Exit Sub

        mutexProcessingEvents.WaitOne()
        neoUpdateEvents = True
        mutexProcessingEvents.ReleaseMutex()

        mutProcessingZones.WaitOne()
        neoUpdateZones = True
        mutProcessingZones.ReleaseMutex()

        neoUpdatePresets = True

        mutProcessingPaMics.WaitOne()
        neoUpdateZALROVIOMics = True
        mutProcessingPaMics.ReleaseMutex()

        mutProcessingOther.WaitOne()
        neoUpdateOther = True
        mutProcessingOther.ReleaseMutex()

    End Sub

    ''' <summary>
    ''' Reconciles the project's ZALROVIO equipment with the active controller's devicesV2 list for
    ''' bus addresses 1 to 32. It removes devices that belong to the other controller, removes or
    ''' replaces active-controller devices whose class does not match the configured type, and adds
    ''' configured devices that are missing.
    ''' </summary>
    Friend Sub pCheckZALROVIO(Optional ByVal force As Boolean = False)

        ' Any error moves on to the next statement, so control still reaches the final reset of
        ' the busy flag.
        On Error Resume Next

        ' Static, so the flag lives across calls; a call made while a check is already running
        ' returns at once without doing anything.
        Static zalrovioCheckRunning As Boolean = False

        If zalrovioCheckRunning Then Exit Sub
        zalrovioCheckRunning = True

        ' force lets the check run outside Online mode.
        If force OrElse Sistema.WorkMode = Sys.WorkingMode.Online Then

            Dim res As Collection = fcCheckNeoMasterAvailable()

            If res("state") = API_RESULT.OK Then

                Dim activeNeo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                Dim otherNeo As NEO = Nothing
                Dim activeDev As IEquipment = Nothing
                Dim otherDev As IEquipment = Nothing
                Dim changed As Boolean = False

                ' Each early exit clears the busy flag itself, because Exit Sub skips the reset at
                ' the end.
                If activeNeo Is Nothing Then
                    zalrovioCheckRunning = False
                    Exit Sub
                End If

                ' The check runs only when all of the controller's data is up to date, so a partly
                ' loaded configuration never removes equipment.
                If Not activeNeo.DLLReference.OnDate(NEO_DATA_VERSIONS.ALL) Then
                    zalrovioCheckRunning = False
                    Exit Sub
                End If

                If activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2 IsNot Nothing Then

                    If activeNeo.IsBackup Then
                        otherNeo = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                    Else
                        otherNeo = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                    End If

                    ' Slot i mirrors devicesV2(i). A device that is not installed leaves its slot
                    ' at 0, and since the scan only looks up 1 to 32, such a slot is never
                    ' matched.
                    Dim activeAddrs(activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1) As Byte
                    Dim idx As Integer

                    For i As Integer = 0 To activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                        If activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(i).installed Then
                            activeAddrs(i) = activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr
                        End If
                    Next

                    ' When an address appears in more than one slot, IndexOf returns the first
                    ' one. idx indexes both activeAddrs and devicesV2.
                    idx = -1

                    For addr As Byte = 1 To 32

                        ' The project keeps ZALROVIO devices only under the active controller, so
                        ' any device found at this address under the other controller is removed.
                        If otherNeo IsNot Nothing Then
                            otherDev = Sistema.getEquipment(otherNeo.GetZALROVIOKeyByAddress(addr))
                            If otherDev IsNot Nothing Then
                                hGui_RemoveEquipment(otherDev.Key, True, False)
                                changed = True
                            End If
                        End If

                        idx = Array.IndexOf(activeAddrs, addr)
                        activeDev = Sistema.getEquipment(activeNeo.GetZALROVIOKeyByAddress(addr))

                        ' There are three cases. A project device whose address is configured is
                        ' checked for its class. A project device whose address is not configured
                        ' is removed. A configured address with no project device is added.
                        If activeDev IsNot Nothing Then
                            If idx >= 0 Then
                                ' And binds tighter than OrElse, so each line tests one configured
                                ' type against its expected class. A type outside these four never
                                ' causes a replacement.
                                If activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(idx).type = ZALROVIO_DEVICE_TYPES.MICROPHONE_PA And activeDev.GetType() <> GetType(MPS) OrElse
                                   activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(idx).type = ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS And activeDev.GetType() <> GetType(MPSplus) OrElse
                                   activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(idx).type = ZALROVIO_DEVICE_TYPES.MICROPHONE_E And activeDev.GetType() <> GetType(FPMic) OrElse
                                   activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(idx).type = ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2 And activeDev.GetType() <> GetType(VAP1DE) Then
                                    hGui_RemoveEquipment(activeDev.Key, True, False)
                                    With activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(idx)
                                        ' The device is re-added with its bus address as text and
                                        ' its configured type converted to the list form's model
                                        ' value.
                                        mdlZalrovioDevices.hGui_ZalrovioDevAdd(addr.ToString(), CType(.type, clsFormZalrovioMicsList.ZalrovioModel), True)
                                    End With
                                    changed = True
                                End If
                            Else
                                hGui_RemoveEquipment(activeDev.Key, True, False)
                                changed = True
                            End If
                        ElseIf idx >= 0 Then
                            ' Any ACSI entry the controller object holds at this address is
                            ' dropped before the device is added again.
                            activeNeo.RemoveACSIdeviceByDir(addr)
                            With activeNeo.DLLReference.NeoConfig.zalrovio.devicesV2(idx)
                                mdlZalrovioDevices.hGui_ZalrovioDevAdd(addr.ToString(), CType(.type, clsFormZalrovioMicsList.ZalrovioModel), True)
                            End With
                            changed = True
                        End If

                    Next

                End If

                ' The views are rebuilt once, after all addresses are handled, and only when
                ' something changed.
                If changed Then pSys2GUIviews()

                activeNeo = Nothing
                otherNeo = Nothing

            End If

        End If

        zalrovioCheckRunning = False

    End Sub

    ''' <summary>
    ''' Reconciles the project's VCC/PAZC devices for addresses 0 to 7 with the active controller's
    ''' vcc array, using the same busy flag, mode and up-to-date guards as the ZALROVIO check.
    ''' </summary>
    Friend Sub pCheckVCC(Optional ByVal force As Boolean = False)

        On Error Resume Next

        Static vccCheckRunning As Boolean = False

        If vccCheckRunning Then Exit Sub
        vccCheckRunning = True

        If force OrElse Sistema.WorkMode = Sys.WorkingMode.Online Then

            Dim res As Collection = fcCheckNeoMasterAvailable()

            If res("state") = API_RESULT.OK Then

                Dim activeNeo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                Dim otherNeo As NEO = Nothing
                Dim activeDev As IEquipment = Nothing
                Dim otherDev As IEquipment = Nothing
                Dim changed As Boolean = False
                Dim found As Boolean = False

                ' The busy flag is cleared before each early exit, because Exit Sub skips the
                ' reset at the end.
                If activeNeo Is Nothing Then
                    vccCheckRunning = False
                    Exit Sub
                End If

                If Not activeNeo.DLLReference.OnDate(NEO_DATA_VERSIONS.ALL) Then
                    vccCheckRunning = False
                    Exit Sub
                End If

                If activeNeo.IsBackup Then
                    otherNeo = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                Else
                    otherNeo = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
                End If

                For addr As Integer = 0 To 7

                    ' A PAZC device at this address under the non-active controller is taken out
                    ' of that controller and out of the project.
                    If otherNeo IsNot Nothing Then
                        otherDev = Sistema.getEquipment(otherNeo.GetPAZCKeyByAddress(CByte(addr)))
                        If otherDev IsNot Nothing Then
                            With otherNeo.DLLReference.NeoConfig
                                found = False
                                If .vcc IsNot Nothing Then
                                    For i As Integer = 0 To .vcc.Length - 1
                                        If .vcc(i).addr = addr Then
                                            found = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                otherNeo.RemovePAZCdeviceByAddress(CByte(addr))
                                hGui_RemoveEquipment(otherDev.Key, True, False)
                                changed = True
                            End With
                        End If
                    End If

                    activeDev = Sistema.getEquipment(activeNeo.GetPAZCKeyByAddress(CByte(addr)))

                    If activeDev IsNot Nothing Then
                        With activeNeo.DLLReference.NeoConfig
                            found = False
                            If .vcc IsNot Nothing Then
                                For i As Integer = 0 To .vcc.Length - 1
                                    If .vcc(i).addr = addr Then
                                        found = True
                                        Exit For
                                    End If
                                Next
                            End If
                            ' The project device stays only if some vcc entry has this address.
                            If Not found Then
                                hGui_RemoveEquipment(activeDev.Key, True, False)
                                changed = True
                            End If
                        End With
                    Else
                        ' A vcc entry with no project device is added from its address, zone id
                        ' and info text. Only the first entry with this address is used.
                        With activeNeo.DLLReference.NeoConfig
                            If .vcc IsNot Nothing Then
                                For i As Integer = 0 To .vcc.Length - 1
                                    If .vcc(i).addr = addr Then
                                        mdlPAZC.hGui_PAZCconfig(.vcc(i).addr.ToString(), .vcc(i).zoneId.ToString(), .vcc(i).info, True, True, False)
                                        changed = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End With
                    End If

                Next

                If changed Then pSys2GUIviews()

                activeNeo = Nothing

            End If

        End If

        vccCheckRunning = False

    End Sub

    ''' <summary>
    ''' Matches the project's FlexNet extensions with the active controller's flexnetSlaves list in
    ''' order. Slave n (counted from 1) corresponds to FlexNet id n+1.
    ''' </summary>
    Friend Sub pCheckFlexNet(Optional ByVal force As Boolean = False)

        On Error Resume Next

        Static flexNetCheckRunning As Boolean = False

        If flexNetCheckRunning Then Exit Sub
        flexNetCheckRunning = True

        If force Or Sistema.WorkMode = Sys.WorkingMode.Online Then

            Dim res As Collection = fcCheckNeoMasterAvailable()

            If res("state") = API_RESULT.OK Then

                Dim activeNeo As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                Dim changed As Boolean = False
                Dim projectCount As Integer = 0
                Dim deviceCount As Integer = 0

                ' The busy flag is cleared before each early exit, because Exit Sub skips the
                ' reset at the end.
                If activeNeo Is Nothing Then
                    flexNetCheckRunning = False
                    Exit Sub
                End If

                If Not activeNeo.DLLReference.OnDate(NEO_DATA_VERSIONS.ALL) Then
                    flexNetCheckRunning = False
                    Exit Sub
                End If

                projectCount = CInt(Sistema.FlexnetEquipmentCount)

                If activeNeo.DLLReference.NeoConfig.flexnetSlaves IsNot Nothing Then
                    deviceCount = activeNeo.DLLReference.NeoConfig.flexnetSlaves.Count()
                End If

                ' The controller reports no slaves, so the project's extensions are removed
                ' starting from id 2, the id of the first slave.
                If deviceCount = 0 Then
                    If projectCount > 0 Then
                        Sistema.removeEquipmentFromFlexnetId(2)
                        changed = True
                    End If
                Else
                    ' n stops at the first position where the IP or inner model differs, or just
                    ' past the shorter list. For example, with 3 in the project, 3 on the device
                    ' and a mismatch at slave 2, n ends at 2; project ids from 3 are removed, and
                    ' slaves 2 and 3 are added.
                    Dim n As Integer = 1
                    While n <= projectCount And n <= deviceCount
                        Dim ext As NEOExtension = Sistema.getEquipmentNEOextensionByFlexnetId(CByte(n + 1))
                        ' The slave's IP parts are joined with dots to compare with the project
                        ' string. Models are compared by inner model string, so two codes with the
                        ' same inner model count as equal.
                        If ext.IP <> String.Join(".", activeNeo.DLLReference.NeoConfig.flexnetSlaves(n - 1).IP) Or
                           fsGetInnerModelStringFromModelCode(ext.ModelCode) <> fsGetInnerModelStringFromModelCode(activeNeo.DLLReference.NeoConfig.flexnetSlaves(n - 1).modelCode) Then
                            Exit While
                        End If
                        n += 1
                    End While

                    ' A true result means the project holds an extension that does not match from
                    ' position n on; the removal starts at that position's id.
                    If n <= projectCount Then
                        Sistema.removeEquipmentFromFlexnetId(CByte(n + 1))
                        changed = True
                    End If

                    ' Every slave from position n on is added, so the project's order follows the
                    ' device's.
                    If n <= deviceCount Then
                        For q As Integer = n To deviceCount
                            If Sistema.isNeoPlusProject Then
                                ' In a NEO plus project, device codes 11 to 16 become standard
                                ' extensions and 18 to 21 become plus extensions. Any other code
                                ' adds nothing, but changed is still set.
                                Select Case activeNeo.DLLReference.NeoConfig.flexnetSlaves(q - 1).meldarelDeviceCode
                                    Case 11 To 16
                                        hGui_AddNewEquipment("neoextension", String.Join(".", activeNeo.DLLReference.NeoConfig.flexnetSlaves(q - 1).IP), fsGetInnerModelStringFromModelCode(activeNeo.DLLReference.NeoConfig.flexnetSlaves(q - 1).modelCode), True)
                                    Case 18 To 21
                                        hGui_AddNewEquipment("neoextensionplus", String.Join(".", activeNeo.DLLReference.NeoConfig.flexnetSlaves(q - 1).IP), fsGetInnerModelStringFromModelCode(activeNeo.DLLReference.NeoConfig.flexnetSlaves(q - 1).modelCode), True)
                                End Select
                            Else
                                hGui_AddNewEquipment("neoextension", String.Join(".", activeNeo.DLLReference.NeoConfig.flexnetSlaves(q - 1).IP), fsGetInnerModelStringFromModelCode(activeNeo.DLLReference.NeoConfig.flexnetSlaves(q - 1).modelCode), True)
                            End If
                        Next
                        changed = True
                    End If
                End If

                If changed Then pSys2GUIviews()

                activeNeo = Nothing

            End If

        End If

        flexNetCheckRunning = False

    End Sub

    ''' <summary>
    ''' Only runs outside Online mode. It writes the master/backup pairing into the configuration of
    ''' each controller present. With no backup, it turns the mode off on the master and gives
    ''' all-zero addresses.
    ''' </summary>
    Friend Sub pUpdateMasterBackupConfig()

        Dim Master As NEO
        Dim Backup As NEO

        If Sistema Is Nothing Then Exit Sub

        If Sistema.WorkMode = Sys.WorkingMode.Online Then Exit Sub

        Master = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        Backup = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

        If Master Is Nothing Then Exit Sub

        If Backup Is Nothing Then
            Master.DLLReference.foSetMasterBackupModeConfig(False, "0.0.0.0", "0.0.0.0")
            Exit Sub
        End If

        Master.DLLReference.foSetMasterBackupModeConfig(True, Master.IP, Backup.IP)
        Backup.DLLReference.foSetMasterBackupModeConfig(True, Master.IP, Backup.IP)

    End Sub

    ''' <summary>
    ''' While online, reads the active controller's clock once per online period. If it differs from
    ''' this PC by 60 seconds or more, it asks whether to set the controller to the PC time.
    ''' </summary>
    Friend Sub pCheckSysctrlDateTime()

        ' The flag is cleared in Offline mode or when there is no active controller, so the next
        ' online period checks again.
        Static gcDateAlreadyUpdated As Boolean = False

        Dim activeNeo As NEO
        Dim dvNeo As Date

        activeNeo = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        If activeNeo IsNot Nothing Then
            If Sistema.WorkMode = Sys.WorkingMode.Offline Then
                gcDateAlreadyUpdated = False

                ' Offline always turns off the controller's automatic time update.
                activeNeo.DLLReference.foSetTimeAutoUpdateEnable(False)
            Else
                If gcDateAlreadyUpdated = False Then

                    If activeNeo.DLLReference.foGetDeviceTime(dvNeo, 1000)("state") = NEO_RESULT.OK Then

                        ' The absolute difference counts in either direction. For example, a
                        ' 59-second gap never prompts, while a 61-second gap behind or ahead does.
                        If Math.Abs(DateDiff(DateInterval.Second, dvNeo, Now)) >= 60 Then
                            ' While another dialog is showing, the question is skipped and the
                            ' flag stays false, so a later call asks again.
                            If clsNEOcGUI.frmDialog.Visible = False Then
                                Dim dvNeoText As String = vbCrLf & dvNeo.ToShortDateString() & " - " & dvNeo.ToString("HH:mm:ss") & vbCrLf
                                Dim dvSysctrlText As String = vbCrLf & Now.ToShortDateString() & " - " & Now.ToString("HH:mm:ss") & vbCrLf
                                If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoCambioFechaHoraNEO,
                                                            dvNeoText,
                                                            dvSysctrlText),
                                                            STR_APP_NAME,
                                                            clsFrmDialog.Image.Question, "", False, False, "", False) = DialogResult.Yes Then
                                    ' Yes sets the controller time and then enables automatic
                                    ' updating; No disables it. Either answer marks the check as
                                    ' done.
                                    activeNeo.DLLReference.foSetTime()
                                    activeNeo.DLLReference.foSetTimeAutoUpdateEnable(True)
                                Else
                                    activeNeo.DLLReference.foSetTimeAutoUpdateEnable(False)
                                End If
                                gcDateAlreadyUpdated = True
                            End If
                        End If
                    End If
                End If
            End If
        Else
            gcDateAlreadyUpdated = False
        End If

    End Sub

    ''' <summary>
    ''' Tells whether two controller descriptions name the same kind of unit. Plus marks, the "NEO "
    ''' prefix and the localized main and backup words are stripped first. The result is true when
    ''' both remaining texts are in the same language list: extension, controller or standalone.
    ''' </summary>
    Friend Function fvCheckNeoDescriptions(ByVal desc1 As String, ByVal desc2 As String) As Boolean

        ' Two Nothing values match; exactly one Nothing does not; identical texts match without
        ' further work.
        If desc1 Is Nothing And desc2 Is Nothing Then Return True
        If (desc1 Is Nothing And desc2 IsNot Nothing) OrElse (desc1 IsNot Nothing And desc2 Is Nothing) Then Return False

        If desc1 = desc2 Then Return True

        ' For example, "NEO X+" becomes "X" after the plus and prefix removals, before the list
        ' lookup.
        desc1 = desc1.Replace("+", "")
        desc2 = desc2.Replace("+", "")

        desc1 = desc1.Replace("NEO ", String.Empty).Trim()
        desc2 = desc2.Replace("NEO ", String.Empty).Trim()

        desc1 = desc1.Replace(My.Resources.StringResources.Principal, String.Empty).Trim()
        desc2 = desc2.Replace(My.Resources.StringResources.Principal, String.Empty).Trim()

        desc1 = desc1.Replace(My.Resources.StringResources.EquipoControladorBackup, String.Empty).Trim()
        desc2 = desc2.Replace(My.Resources.StringResources.EquipoControladorBackup, String.Empty).Trim()

        If NEO_EXTENSION_LANG_DESCRIPTIONS.IndexOf(desc1) >= 0 And NEO_EXTENSION_LANG_DESCRIPTIONS.IndexOf(desc2) >= 0 Then Return True
        If NEO_CONTROLLER_LANG_DESCRIPTIONS.IndexOf(desc1) >= 0 And NEO_CONTROLLER_LANG_DESCRIPTIONS.IndexOf(desc2) >= 0 Then Return True
        If NEO_STANDALONE_LANG_DESCRIPTIONS.IndexOf(desc1) >= 0 And NEO_STANDALONE_LANG_DESCRIPTIONS.IndexOf(desc2) >= 0 Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Moves prj to the front of the ten-entry recent list and saves the list in appSettings. Key
    ''' RecentPrjN holds index N-1.
    ''' </summary>
    Public Sub pAddRecentPrj(ByVal prj As String)

        ' A project not in the list is treated as if it were at index 9, so the shift drops the
        ' oldest entry.
        Dim existAt As Integer = 9 'no existe

        For i As Integer = 0 To 9
            If RECENT_PRJS(i) = prj Then
                existAt = i
                Exit For
            End If
        Next

        ' When prj is already first (existAt 0), nothing is saved; only the menu is refreshed. For
        ' existAt 3, entries 2, 1 and 0 move to 3, 2 and 1 (keys RecentPrj4, RecentPrj3 and
        ' RecentPrj2), and prj takes index 0 (key RecentPrj1).
        If existAt > 0 Then
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            For i As Integer = existAt - 1 To 0 Step -1
                RECENT_PRJS(i + 1) = RECENT_PRJS(i)
                ' Every key the shift reaches must already exist in appSettings, because the
                ' settings indexer gives Nothing for an absent key.
                config.AppSettings.Settings(("RecentPrj" + (i + 2).ToString)).Value = RECENT_PRJS(i + 1)
            Next
            RECENT_PRJS(0) = prj
            config.AppSettings.Settings("RecentPrj1").Value = RECENT_PRJS(0)
            config.Save(ConfigurationSaveMode.Modified)
            ' RefreshSection makes later ConfigurationManager.AppSettings reads see the saved
            ' values rather than cached ones.
            ConfigurationManager.RefreshSection("appSettings")
        End If

        clsNEOcGUI.frmMain.pUpdateRecentProjects(RECENT_PRJS)

    End Sub

    ''' <summary>
    ''' For each NEO master or extension in the project, drops the bridge's UDP stream for that
    ''' device's IP on NEO_DLL_PORT_UDP. It does nothing when eCloud is inactive, there is no
    ''' bridge, or there is no project.
    ''' </summary>
    Friend Sub pRemoveProjectECloudDeviceLinks()

        Dim ip As String

        If cloudConnActive = False OrElse L4ToGrpcBridge Is Nothing OrElse Sistema Is Nothing Then Exit Sub

        ip = String.Empty

        For Each dev As IEquipment In Sistema.Equipment
            ' ip is reset for each device, so a device of another type never reuses the previous
            ' device's IP.
            ip = String.Empty
            If dev.Type = "neomaster" OrElse dev.Type = "neomasterplus" Then
                ip = CType(dev, NEO).IP
            ElseIf dev.Type = "neoextension" OrElse dev.Type = "neoextensionplus" Then
                ip = CType(dev, NEOExtension).IP
            End If
            If ip <> String.Empty Then L4ToGrpcBridge.RemoveUdpDataStream(ip, NEO_DLL_PORT_UDP, False)
        Next

    End Sub

    ''' <summary>
    ''' Starts eCloud: it clears the connection flags, creates a new bridge and cancellation source,
    ''' and starts the background status check. It also replaces the 1-second connection-lost timer.
    ''' </summary>
    Public Sub pInitECloud()

        ' A second call while active first goes through pDisableECloud, then builds everything
        ' again.
        If cloudConnActive = True Then pDisableECloud()
        cloudConnActive = True
        cloudConnEstablished = False
        cloudConnLost = False
        L4ToGrpcBridge = New L4ToGrpcClient
        cloudCancellationSource = New CancellationTokenSource
        ' The status check gets the token of the source just created, so pFinishECloud can stop it
        ' by cancelling that source.
        Task.Run(Sub() thCheckECloudStatus(cloudCancellationSource.Token))
        ' The old timer is stopped and disposed before a new one is made, so only one Tick handler
        ' stays live.
        If tmrCheckCloudConnLost IsNot Nothing Then
            tmrCheckCloudConnLost.Stop()
            tmrCheckCloudConnLost.Dispose()
            tmrCheckCloudConnLost = Nothing
        End If
        ' A Windows Forms timer ticks on the UI thread's message loop, so this is expected to run
        ' on the UI thread.
        tmrCheckCloudConnLost = New System.Windows.Forms.Timer()
        tmrCheckCloudConnLost.Interval = 1000
        AddHandler tmrCheckCloudConnLost.Tick, AddressOf hTmrCheckCloudConnLost
        tmrCheckCloudConnLost.Start()

    End Sub

    Friend Sub pRememberLastECloudFirebaseUserUid(uid As String)

        ' A null or empty uid leaves the stored value unchanged.
        If String.IsNullOrEmpty(uid) = False Then
            lastECloudFirebaseUserUid = uid
        End If

    End Sub

    ''' <summary>
    ''' Runs the async account-to-UI sync and waits for it while pumping messages. Continuations
    ''' posted back to the UI thread can still run during the wait, and other UI events can also run
    ''' then.
    ''' </summary>
    Friend Sub pRunSyncCloudAccountToMainFormUserUi()

        Try
            Dim t As Task = pSyncCloudAccountToMainFormUserUiAsync()
            While Not t.IsCompleted
                Application.DoEvents()
                Thread.Yield()
            End While
            ' GetResult rethrows anything the task threw; the empty Catch then discards it, so the
            ' caller never sees a failure.
            t.GetAwaiter().GetResult()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns a new list without system or partner entries and leaves the passed list unchanged.
    ''' Nothing in gives Nothing out, and Nothing entries are removed.
    ''' </summary>
    Friend Function fbFilterUserAuthEntriesForECloudSelector(entries As List(Of UserAuth)) As List(Of UserAuth)
        If entries Is Nothing Then Return Nothing
        Dim result As New List(Of UserAuth)(entries)
        result.RemoveAll(Function(e) fbIsSystemUserAccountDbEntry(e))
        Return result
    End Function

    ''' <summary>
    ''' True for an entry that is no account of the seven application roles, such as a partner or
    ''' system entry, which the login (clsFrmStart) also keeps out of the account selector. The
    ''' role name is compared ignoring case; an entry with no profile counts as such an entry.
    ''' </summary>
    Friend Function fbIsSystemUserAccountDbEntry(entry As UserAuth) As Boolean
        ' Profiles are matched by enum member name, so a stored "operator" or "OPERATOR" matches
        ' Operator.
        Dim roles As UserProfile() = {UserProfile.Installer, UserProfile.Administrator, UserProfile.Superadmin, UserProfile.Manufacturer,
                                      UserProfile.Maintainer, UserProfile.Operator, UserProfile.Reporter}
        Return entry Is Nothing OrElse Not roles.Any(Function(r) String.Equals(r.ToString(), entry.userProfile, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Stops eCloud in this order: the timer first, then cancelling the status-check token, then
    ''' finishing the bridge. It returns at once when eCloud is not active.
    ''' </summary>
    Public Sub pFinishECloud()

        If cloudConnActive = False Then Exit Sub

        If tmrCheckCloudConnLost IsNot Nothing Then
            tmrCheckCloudConnLost.Stop()
            tmrCheckCloudConnLost.Dispose()
            tmrCheckCloudConnLost = Nothing
        End If

        If cloudCancellationSource IsNot Nothing Then
            cloudCancellationSource.Cancel()
            cloudCancellationSource.Dispose()
            cloudCancellationSource = Nothing
        End If

        ' Finish is awaited on a pool thread and then waited on here. If Finish throws, WaitAll
        ' raises an AggregateException and the bridge reference is not cleared.
        If L4ToGrpcBridge Is Nothing = False Then

            'End L4ToGrpc
            Dim t As Task(Of Boolean) = Task.Run(
                Async Function() As Task(Of Boolean)
                    Return Await L4ToGrpcBridge.Finish()
                End Function
            )

            Task.WaitAll(t)

            L4ToGrpcBridge = Nothing

        End If

    End Sub

#End Region

End Module

' Handles the GUI request to add equipment to the system model, choosing a branch from the type
' string: NEO controllers (plain or plus), NEO extensions (plain or plus) and four microphone
' units. The whole handler holds mutEquipment, and it first rejects any address that
' General.Sistema.fbFreeIP reports as taken. Each branch asks
' General.Sistema.IsPossibleAddEquipment whether another unit of that type fits. It then builds
' and configures the device object, registers it with General.Sistema.addEquipment, refreshes the
' views with pSys2GUIviews and marks the project modified through appModel. Extensions also need a
' main controller that is not stand-alone, and unless they were read from a device, that
' controller's bus must accept them before they are kept. The fromDevice flag marks units read
' back from hardware: it hides most dialogs and gives the new entry's key a REPLACEME prefix.
Option Strict Off
Option Explicit On
Imports LibPDFcreator
Imports System.Threading
Imports Microsoft.VisualBasic.FileIO
Imports System.Reflection
Imports NEOc.Sys
Imports System.Net
Imports System.Net.Sockets
Imports NEOcDataModel.System
Imports NEOcDataModel
Imports System.Runtime.CompilerServices

Partial Module mdlMain

    REM Communication Constants

    REM Accion 485 defines

    REM Aplicacion

    REM Control producto, iconos :: common array parameters

    ''' <summary>
    ''' Gestiona la insercion de un nuevo equipo en el sistema
    ''' </summary>
    Friend Sub hGui_AddNewEquipment(type As String, addr As String, model As String, Optional fromDevice As Boolean = False) Handles appGUI.evAddNewEquipment
        ' With On Error Resume Next, a runtime error in any statement moves on to the next
        ' statement. Because of this, control still reaches ReleaseMutex at the end after a
        ' failing conversion or call, but later steps may run on partly configured objects.
        On Error Resume Next
        ' Blocks until mutEquipment is free, so the address checks, capacity checks and
        ' addEquipment calls below cannot interleave with other code that takes the same mutex. It
        ' is released only by the single ReleaseMutex at the end of the Sub.
        mutEquipment.WaitOne()

        ' The address check runs for every type, including the microphone branches, which never
        ' use addr afterwards. An address already in use ends the handler at once, with a dialog
        ' only when the request comes from the GUI.
        If Not General.Sistema.fbFreeIP(addr) Then
            REM IP en uso
            If Not fromDevice Then
                foShowOkDialog(My.Resources.StringResources.ErrorDireccionIPrepetida, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If

        Else

            ' Type strings are compared exactly, so case differences do not match. An unrecognised
            ' type matches no Case, nothing is added, and control goes straight to the mutex
            ' release.
            Select Case type
                Case "neomaster", "neomasterplus"
                    ' Only the three results handled below have any effect. Any other value
                    ' returned by IsPossibleAddEquipment matches no Case and leaves the system
                    ' unchanged.
                    Select Case General.Sistema.IsPossibleAddEquipment(type)
                        Case Sys.ADD_EQUIPMENT_RESULT.OK
                            ' Default model. Standalone is chosen only by the model-text test
                            ' further down.
                            Dim mdlNEO As MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
                            Dim Plus As Boolean = False
                            Dim ipAddr As IPAddress
                            Dim neoEquips As NEO

                            ' The plus variant is chosen only by the type string, not by the model
                            ' text, and it drives the Plus constructor argument, the model name,
                            ' the description prefix and the master/backup update at the end.
                            If type = "neomasterplus" Then
                                Plus = True
                            End If

                            ' Adding a plus controller from the GUI while online and with a system
                            ' controller already defined is refused with an information dialog.
                            ' Units coming from a device skip this test.
                            If Plus AndAlso General.Sistema.WorkMode = WorkingMode.online AndAlso General.Sistema.SysStatus.SysCtrlDefined AndAlso Not fromDevice Then
                                REM Mensaje informativo
                                foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                ' Exit Select leaves only the innermost Select Case (the
                                ' IsPossibleAddEquipment one), so control falls through the outer
                                ' Select to the mutex release without adding anything.
                                Exit Select
                            End If

                            ' This controller branch shows the invalid-address dialog even when
                            ' fromDevice is set, unlike the extension branch, which stays silent
                            ' in that case.
                            If Not IPAddress.TryParse(addr, ipAddr) Then
                                REM Mensaje error
                                foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                Exit Select
                            End If

                            ' A model text that contains both the Standalone text and the 8060
                            ' name selects SYSTEM_CONTROLLER_8060_STAND_ALONE. Any other text keeps the SYSTEM_CONTROLLER_8060 default
                            ' set above.
                            If model.IndexOf(My.Resources.StringResources.Standalone) >= 0 Then
                                ' Both texts must appear. For example, a model text holding the
                                ' Standalone text but not the 8060 name keeps the default
                                ' SYSTEM_CONTROLLER_8060.
                                If model.IndexOf(STR_SYS_CTRL_8060) >= 0 Then
                                    mdlNEO = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE
                                End If
                            Else
                                If model.IndexOf(STR_SYS_CTRL_8060) >= 0 Then
                                    mdlNEO = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
                                End If
                            End If

                            ' The device object is built from the chosen model code, the
                            ' application name and version string, and the Plus flag. Everything
                            ' below only sets properties on it before it is registered.
                            neoEquips = New NEO(mdlNEO, fsGetAppNameAndVersion(), Plus)

                            ' Sets the model name and base description. Example: a plus
                            ' non-standalone controller ends with Model = STR_SYS_CTRL_8060_PLUS
                            ' and Description = the NEO resource + "+ " + the Controller resource.
                            ' A plain standalone one gets STR_SYS_CTRL_8060_STANDALONE and NEO + "
                            ' " + Standalone.
                            If mdlNEO = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE Then
                                neoEquips.Model = STR_SYS_CTRL_8060_STANDALONE
                                neoEquips.Description = My.Resources.StringResources.Standalone
                            Else
                                If Plus Then
                                    neoEquips.Model = STR_SYS_CTRL_8060_PLUS
                                Else
                                    neoEquips.Model = STR_SYS_CTRL_8060
                                End If

                                neoEquips.Description = My.Resources.StringResources.Controller
                            End If

                            If Plus Then
                                neoEquips.Description = String.Concat(My.Resources.MELDAREL.NEO, "+ ", neoEquips.Description)
                            Else
                                neoEquips.Description = String.Concat(My.Resources.MELDAREL.NEO, " ", neoEquips.Description)
                            End If

                            ' The display name comes from the screen model name mapped from the
                            ' inner Model just set, together with the object's Id. Model must
                            ' therefore be assigned before this line.
                            neoEquips.Name = General.Sistema.getOrdinalNameEquipment(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(neoEquips.Model), neoEquips.Id)

                            ' When the cloud connection is active, the device is pointed at the
                            ' loopback address on a local UDP port taken from L4ToGrpcBridge. An
                            ' existing stream for this addr and NEO_DLL_PORT_UDP is reused, and a
                            ' new one is created only when the lookup fails. Traffic for this unit
                            ' then goes through that local stream instead of straight to addr.
                            If cloudConnActive Then
                                Dim localPort As Integer = -1

                                If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(addr, NEO_DLL_PORT_UDP, localPort) Then
                                    L4ToGrpcBridge.AddUdpDataStream(addr, NEO_DLL_PORT_UDP, localPort)
                                End If

                                neoEquips.ECloudEnabled = True
                                neoEquips.ECloudAddress = "127.0.0.1"
                                neoEquips.ECloudPort = localPort
                            End If

                            ' IP keeps the real device address even when the ECloud settings
                            ' redirect traffic to loopback.
                            neoEquips.IP = addr

                            neoEquips.DLLReference.foSetTimeAutoUpdateEnable(TimeAutoUpdate)

                            neoEquips.DLLReference.EventManagerActivateSubscription(cEM_MAX_ACTION_CMD_485_LENGTH)

                            ' VA event restrictions are lifted only when the current GUI profile's
                            ' name equals the Fabricante resource string. Any other profile keeps
                            ' them.
                            neoEquips.DLLReference.disableVAEventsRestrictions = clsNEOcGUI.currentProfile.fsGetProfileName = My.Resources.StringResources.Fabricante

                            ' IPAddress.TryParse also accepts shortened or IPv6 forms. For
                            ' example, "10.1" parses but splits into 2 parts, so in this branch
                            ' the Ethernet address in the DLL configuration is left unchanged
                            ' while IP still holds the text.
                            Dim add() As String = addr.Split(".")

                            If add.Length = 4 Then
                                Dim newAddress(3) As Byte

                                newAddress(0) = CByte(add(0))
                                newAddress(1) = CByte(add(1))
                                newAddress(2) = CByte(add(2))
                                newAddress(3) = CByte(add(3))

                                ' Only the address bytes change. Mask, gateway and DNS are read
                                ' back from the DLL's current Ethernet configuration and passed
                                ' through unchanged.
                                neoEquips.DLLReference.foSetEthernetConfig(newAddress, neoEquips.DLLReference.NeoConfig.ethConfig.mask, neoEquips.DLLReference.NeoConfig.ethConfig.gateway, neoEquips.DLLReference.NeoConfig.ethConfig.dns, False)
                            End If

                            ' Registration happens only after all configuration above, so the
                            ' system model never holds a half-configured controller from this
                            ' path.
                            General.Sistema.addEquipment(neoEquips)

                            ' For units read from hardware, the entry is marked Linked and its key
                            ' is passed to replaceEquipmentKey together with the same key prefixed
                            ' by "REPLACEME". For example, key K is paired with "REPLACEMEK".
                            If fromDevice Then
                                REM Reemplazo equipo creado desde el GUI por el equipo con los parámetros obtenidos del equipo
                                Dim backupKey As String

                                backupKey = "REPLACEME" & neoEquips.Key

                                neoEquips.Linked = True
                                General.Sistema.replaceEquipmentKey(neoEquips.Key, backupKey)

                                ' Attachment flags are set only for plus units read from a device.
                                ' A backup unit sets SysCtrlBackupAttached, and any other plus
                                ' unit sets SysCtrlAttached.
                                If neoEquips.IsNeoPlus Then
                                    If neoEquips.IsBackup Then
                                        General.Sistema.SysStatus.SysCtrlBackupAttached = True
                                    Else
                                        General.Sistema.SysStatus.SysCtrlAttached = True
                                    End If
                                End If
                            End If

                            ' Runs after addEquipment, so the master/backup update sees the new
                            ' plus controller already in the system.
                            If Plus Then
                                pUpdateMasterBackupConfig()
                            End If

                            ' Only the local reference is dropped. The object stays reachable
                            ' through the system's equipment collection, so it is not disposed
                            ' here.
                            neoEquips = Nothing
                            ' The controller branch refreshes the views and marks the project
                            ' modified even for units read from a device, unlike the extension
                            ' branch.
                            pSys2GUIviews()

                            appModel.SetModifiedProject()

                        ' In the controller branch, the limit and compatibility dialogs are shown
                        ' regardless of fromDevice.
                        Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                            REM Mensaje error
                            foShowOkDialog(My.Resources.StringResources.NMaxNEOMaster, STR_APP_NAME, clsFrmDialog.Image.Warning)

                            Exit Select

                        Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                            REM Mensaje error
                            foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)

                            Exit Select

                    End Select

                ' Extensions need a main controller. Without one, the outer Else shows an error,
                ' even for units read from a device.
                Case "neoextension", "neoextensionplus"
                    Dim neoMaster As NEO = General.Sistema.getEquipmentNEO(SYSCTRL_SELECTION.MAIN_CONTROLLER)
                    If neoMaster IsNot Nothing Then
                        ' A stand-alone main controller cannot take extensions. The request is
                        ' dropped, and a dialog is shown only for GUI requests.
                        If neoMaster.ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE Then
                            If Not fromDevice Then
                                REM Mensaje error
                                foShowOkDialog(My.Resources.StringResources.ErrorNEOstandaloneExtensions, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                Exit Select
                            Else
                                Exit Select
                            End If
                        End If

                        ' Capacity and compatibility are checked only after the controller checks
                        ' pass, so a missing or stand-alone controller is reported first.
                        Select Case General.Sistema.IsPossibleAddEquipment(type)
                            Case Sys.ADD_EQUIPMENT_RESULT.OK
                                Dim neoEquips As NEOExtension = Nothing
                                Dim mdlNEO As MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.NEOEX
                                Dim Plus As Boolean = False
                                Dim ipAddr As IPAddress

                                If type = "neoextensionplus" Then
                                    Plus = True
                                End If

                                ' The controller's zone count is read before the extension is
                                ' added and is used as the base for numbering the extension's
                                ' outputs below.
                                Dim NumZonesFromExtensions As UShort = CType(neoMaster.GetNumZones, UInt16)

                                If Not IPAddress.TryParse(addr, ipAddr) Then
                                    If Not fromDevice Then
                                        REM Mensaje error
                                        foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                        Exit Select
                                    Else
                                        Exit Select
                                    End If
                                End If

                                ' The model text is mapped to a code. &HFF is the value for which
                                ' the Else branch at the end reports an unknown model and adds
                                ' nothing.
                                mdlNEO = foGetNEOModelCodeFromNEOModelString(model)

                                If mdlNEO <> &HFF Then
                                    ' The generic NEOEX default set above is replaced here by the
                                    ' mapped code, and model keeps the caller's text unchanged as
                                    ' the Model property.
                                    neoEquips = New NEOExtension(mdlNEO, fsGetAppNameAndVersion(), Plus)
                                    neoEquips.Model = model
                                    If cloudConnActive Then
                                        Dim localPort As Integer = -1

                                        If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(addr, NEO_DLL_PORT_UDP, localPort) Then
                                            L4ToGrpcBridge.AddUdpDataStream(addr, NEO_DLL_PORT_UDP, localPort)
                                        End If

                                        neoEquips.ECloudEnabled = True
                                        neoEquips.ECloudAddress = "127.0.0.1"
                                        neoEquips.ECloudPort = localPort
                                    End If
                                    neoEquips.IP = addr

                                    neoEquips.Name = General.Sistema.getOrdinalNameEquipment(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(neoEquips.Model), neoEquips.id)
                                    neoEquips.Description = My.Resources.StringResources.Extension
                                    If Plus Then
                                        neoEquips.Description = String.Concat(My.Resources.MELDAREL.NEO, "+ ", neoEquips.Description)
                                    Else
                                        neoEquips.Description = String.Concat(My.Resources.MELDAREL.NEO, " ", neoEquips.Description)
                                    End If

                                    REM Offline: set everything (DC, FIRE, TROU) and 140 pernames chars
                                    neoEquips.DLLReference.pSetDefaultOfflineValues(True, True, True, 140)

                                    REM Asignar Zonas a las Salidas
                                    Dim idCurrentZoneAssign As UInt16
                                    ' Each output gets the next zone after the controller's zones.
                                    ' Example: with 8 zones on the controller and 4 outputs,
                                    ' outputs 1 to 4 are assigned zones 9, 10, 11 and 12.
                                    For cont As Integer = 1 To neoEquips.OutputCount
                                        idCurrentZoneAssign = NumZonesFromExtensions + cont
                                        neoEquips.DLLReference.foSetOvZoneAssignation(CByte(cont), idCurrentZoneAssign)
                                    Next

                                    ' Same split as in the controller branch, but here an address
                                    ' that does not split into 4 parts is treated as invalid: the
                                    ' unit is disposed and nothing is added.
                                    Dim ip() As String = addr.Split(".")

                                    If ip.Length = 4 Then
                                        Dim newAddress(3) As Byte

                                        newAddress(0) = CByte(ip(0))
                                        newAddress(1) = CByte(ip(1))
                                        newAddress(2) = CByte(ip(2))
                                        newAddress(3) = CByte(ip(3))

                                        neoEquips.DLLReference.foSetEthernetConfig(newAddress, neoEquips.DLLReference.NeoConfig.ethConfig.mask, neoEquips.DLLReference.NeoConfig.ethConfig.gateway, neoEquips.DLLReference.NeoConfig.ethConfig.dns, False)
                                    Else
                                        If Not fromDevice Then
                                            REM Mensaje error
                                            foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                        End If
                                        ' The extension has not been registered anywhere yet, so
                                        ' it is disposed on every failure path before
                                        ' addEquipment.
                                        neoEquips.Dispose()

                                        Exit Select
                                    End If

                                    ' The address is checked again before bus registration. On
                                    ' failure the unit is disposed, with a separate message saying
                                    ' the address is used by another device.
                                    If Not General.Sistema.fbFreeIP(addr) Then
                                        REM IP en uso
                                        If Not fromDevice Then
                                            foShowOkDialog(My.Resources.StringResources.ErrorDireccionIPusadaPorOtroDispositivo, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                        End If
                                        neoEquips.Dispose()

                                        Exit Select
                                    End If
                                    Dim returnValues As Collection

                                    ' A unit read from the device is not registered on the
                                    ' controller bus again. A successful OK state is made up
                                    ' locally so that it follows the same path as a successful bus
                                    ' add.
                                    If fromDevice Then
                                        returnValues = New Collection
                                        returnValues.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.OK, "state")
                                    Else
                                        REM Añadimos el equipo al bus del neomaster
                                        returnValues = General.Sistema.getEquipmentNEO(SYSCTRL_SELECTION.MAIN_CONTROLLER).DLLReference.foSetAddFlexnetDevice(neoEquips.IP, mdlNEO)
                                    End If

                                    ' Only state OK counts as success. Any other result is passed
                                    ' whole to pShowErrorDialog. The unit was never added, so it
                                    ' is disposed here.
                                    If returnValues IsNot Nothing AndAlso returnValues.Contains("state") AndAlso returnValues.Item("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                                        ' In online mode, the new extension object is switched to
                                        ' offline with pSetOnline before it joins the system
                                        ' model.
                                        If General.Sistema.WorkMode = WorkingMode.online Then
                                            REM Colocamos el equipo online a modo offline
                                            neoEquips.DLLReference.pSetOnline(False, 0, 0, 140)
                                        End If

                                        ' Added only after a successful state, so a failed bus
                                        ' registration never leaves an entry in the system.
                                        General.Sistema.addEquipment(neoEquips)

                                        If fromDevice Then
                                            REM Reemplazo equipo creado desde el GUI por el equipo con los parámetros obtenidos del equipo
                                            Dim backupKey As String
                                            ' Same key handling as in the controller branch: the
                                            ' entry is marked Linked and its key is paired with a
                                            ' "REPLACEME"-prefixed copy.
                                            backupKey = "REPLACEME" & neoEquips.Key
                                            neoEquips.Linked = True
                                            General.Sistema.replaceEquipmentKey(neoEquips.Key, backupKey)
                                        End If

                                        neoEquips = Nothing
                                        ' Devices read from hardware skip the view refresh and the
                                        ' info-panel refresh, but the project is still marked
                                        ' modified.
                                        If Not fromDevice Then
                                            pSys2GUIviews()
                                        End If

                                        appModel.SetModifiedProject()

                                        If Not fromDevice Then
                                            ' The info view is asked to refresh only when it is
                                            ' visible, so a hidden view is not reloaded.
                                            If clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbIsVisible Then REM Only refresh if active
                                                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                                            End If
                                        End If
                                    Else
                                        ' On failure, the object is disposed before any dialog,
                                        ' and pShowErrorDialog receives the Collection as
                                        ' returned, which may be Nothing or lack "state".
                                        neoEquips.Dispose()

                                        If Not fromDevice Then
                                            REM Mensaje error
                                            pShowErrorDialog(returnValues)
                                            Exit Select
                                        Else
                                            Exit Select
                                        End If
                                    End If
                                Else
                                    ' Reached when the model text mapped to &HFF. The unit was
                                    ' never built, so there is nothing to dispose.
                                    If Not fromDevice Then
                                        REM Mensaje error
                                        foShowOkDialog(My.Resources.StringResources.ErrorModeloDeEquipoDesconocido, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                        Exit Select
                                    Else
                                        Exit Select
                                    End If
                                End If

                            ' In the extension and microphone branches, limit and compatibility
                            ' results are silent for units read from a device.
                            Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.NMaxNEOExtension, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                            Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                        End Select
                    Else
                        REM Mensaje error
                        foShowOkDialog(My.Resources.StringResources.ErrorExtensionSinControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                        ' The no-controller error is shown regardless of fromDevice.
                        Exit Select
                    End If

                ' The microphone branches need a main controller but use no address or bus
                ' registration. Each builds a fixed model, names it from its own Address,
                ' registers it, refreshes the views and marks the project modified.
                Case "mpsmic"
                    If General.Sistema.getEquipmentNEO(SYSCTRL_SELECTION.MAIN_CONTROLLER) IsNot Nothing Then
                        Select Case General.Sistema.IsPossibleAddEquipment(type)
                            Case Sys.ADD_EQUIPMENT_RESULT.OK
                                REM Actualmente solo se oferta a partir de la release 3.4.0
                                Dim neoEquips As MPS
                                neoEquips = New MPS()
                                ' The model name is fixed, and the name below is built from the
                                ' screen name mapped from this inner name and the Address property
                                ' converted with CInt.
                                neoEquips.Model = "MPS8Z"
                                neoEquips.Name = General.Sistema.getOrdinalNameEquipment(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(neoEquips.Model), CInt(neoEquips.Address))
                                neoEquips.Description = My.Resources.StringResources.MicPA
                                General.Sistema.addEquipment(neoEquips)
                                neoEquips = Nothing
                                pSys2GUIviews()
                                appModel.SetModifiedProject()

                            Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.NMaxBusSACI, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                            Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                        End Select
                    Else
                        REM Mensaje error
                        foShowOkDialog(My.Resources.StringResources.ErrorACSIsinControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                        ' No main controller means no microphone unit can be added. The dialog
                        ' appears even for units read from a device.
                        Exit Select
                    End If

                ' Plus variant of the branch above: it builds an MPSplus object with model
                ' "MPS8Z+" and the same MicPA description.
                Case "mpsmicplus"
                    If General.Sistema.getEquipmentNEO(SYSCTRL_SELECTION.MAIN_CONTROLLER) IsNot Nothing Then
                        Select Case General.Sistema.IsPossibleAddEquipment(type)
                            Case Sys.ADD_EQUIPMENT_RESULT.OK
                                REM Actualmente solo se oferta a partir de la release 3.4.0
                                Dim neoEquips As MPSplus
                                neoEquips = New MPSplus()
                                neoEquips.Model = "MPS8Z+"
                                neoEquips.Name = General.Sistema.getOrdinalNameEquipment(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(neoEquips.Model), CInt(neoEquips.Address))
                                neoEquips.Description = My.Resources.StringResources.MicPA
                                General.Sistema.addEquipment(neoEquips)
                                neoEquips = Nothing
                                pSys2GUIviews()
                                appModel.SetModifiedProject()

                            Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.NMaxBusSACI, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                            Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                        End Select
                    Else
                        REM Mensaje error
                        foShowOkDialog(My.Resources.StringResources.ErrorACSIsinControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                        Exit Select
                    End If

                ' Builds an FPMic with model "VAP1" and the MicE description. The controller and
                ' capacity checks are the same as for the other microphone types.
                Case "vapmic"
                    If General.Sistema.getEquipmentNEO(SYSCTRL_SELECTION.MAIN_CONTROLLER) IsNot Nothing Then
                        Select Case General.Sistema.IsPossibleAddEquipment(type)
                            Case Sys.ADD_EQUIPMENT_RESULT.OK
                                REM Actualmente solo se oferta a partir de la release 3.4.0
                                Dim neoEquips As FPMic
                                neoEquips = New FPMic()
                                neoEquips.Model = "VAP1"
                                neoEquips.Name = General.Sistema.getOrdinalNameEquipment(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(neoEquips.Model), CInt(neoEquips.Address))
                                neoEquips.Description = My.Resources.StringResources.MicE
                                General.Sistema.addEquipment(neoEquips)
                                neoEquips = Nothing
                                pSys2GUIviews()
                                appModel.SetModifiedProject()

                            Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.NMaxBusSACI, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                            Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                        End Select
                    Else
                        REM Mensaje error
                        foShowOkDialog(My.Resources.StringResources.ErrorACSIsinControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                        Exit Select
                    End If

                ' Builds a VAP1DE with model "VAP1DE" and the MicE description, following the same
                ' pattern as the branch above.
                Case "vapdemic"
                    If General.Sistema.getEquipmentNEO(SYSCTRL_SELECTION.MAIN_CONTROLLER) IsNot Nothing Then
                        Select Case General.Sistema.IsPossibleAddEquipment(type)
                            Case Sys.ADD_EQUIPMENT_RESULT.OK
                                REM Actualmente solo se oferta a partir de la release 3.4.0
                                Dim neoEquips As VAP1DE
                                neoEquips = New VAP1DE()
                                neoEquips.Model = "VAP1DE"
                                neoEquips.Name = General.Sistema.getOrdinalNameEquipment(mdlOEM.fsGetScreenModelNamesFromInnerModelNames(neoEquips.Model), CInt(neoEquips.Address))
                                neoEquips.Description = My.Resources.StringResources.MicE
                                General.Sistema.addEquipment(neoEquips)
                                neoEquips = Nothing
                                pSys2GUIviews()
                                appModel.SetModifiedProject()

                            Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.NMaxBusSACI, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                            Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                                If Not fromDevice Then
                                    REM Mensaje error
                                    foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                                    Exit Select
                                Else
                                    Exit Select
                                End If
                        End Select
                    Else
                        REM Mensaje error
                        foShowOkDialog(My.Resources.StringResources.ErrorACSIsinControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                        Exit Select
                    End If

            End Select

        End If

        ' The only release point. No path in the Sub uses Exit Sub or Return, and every Exit
        ' Select leaves only a Select block, so every path that took the mutex reaches this line.
        mutEquipment.ReleaseMutex()
    End Sub

End Module

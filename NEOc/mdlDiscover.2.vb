' Sends discovery requests either to L4ToGrpcBridge or to appDiscover, depending on
' cloudConnActive, and turns each discovered-device report into an entry that the discovery and
' firmware windows can show. DiscoveredPlusDevice reports are first copied into sDISCOVERED_DEVICE
' and filtered. They then go through the same normalization as other reports: key repair, type
' inference from the model name and a firmware-based promotion of 4500_L units. Each master seen
' gets a NEO240EN connection kept by IP in colOnlineNeoMasters, and ZALROVIO devices are enriched
' from their master's discovered list. Normalized devices are stored by MAC in colOnlineDevices
' under mutOnlineDevices, and getOnlineDevicesByIP takes the same mutex to read them.
Imports System.Net
Imports MELDAREL
Imports System.Configuration
Imports log4net
Imports System.Threading

Module mdlDiscover
#Region "CONST"
    Friend COLOR_IP_OK = Color.FromArgb(255, 255, 255, 255)
    Friend COLOR_IP_WRONG = Color.FromArgb(255, 255, 160, 160)
    Friend COLOR_TBX_DISABLED = Color.FromArgb(255, 224, 224, 224)
    Friend DISCOVER_TMR_DEVICE_TIMEOUT = 5000
    Friend DISCOVER_DEVICE_TIMEOUT_SECS = 30
#End Region


#Region "DiscoveredDevicesColletion"
    ''' <summary>
    ''' Online devices keyed by each device's MAC string. hDiscover_AddDiscovered replaces any entry
    ''' with the same MAC, and it and getOnlineDevicesByIP take mutOnlineDevices before writing or
    ''' enumerating.
    ''' </summary>
    Friend colOnlineDevices As Collection
    Friend mutOnlineDevices As Mutex
    ''' <summary>
    ''' Holds one NEO240EN per master IP. An entry is added the first time a master is seen at that
    ''' IP and reused on later sightings. The ZALROVIO branch and hGui_IdentifyDevice look masters
    ''' up here by IP.
    ''' </summary>
    Friend colOnlineNeoMasters As Dictionary(Of String, MELDAREL.Device.NEO240EN)
#End Region



#Region "Funciones Discover appDiscover"
    ''' <summary>
    ''' Closes a tracked master's connection. In cloud mode it also drops the bridge UDP stream for
    ''' the key's IP on port 60000, but only when that stream exists and either no project is open
    ''' or fbFreeIP reports the IP free. Exceptions are swallowed, so a failed close or removal does
    ''' not reach the caller.
    ''' </summary>
    Private Sub pReleaseMaster(ByVal kvp As KeyValuePair(Of String, MELDAREL.Device.NEO240EN))

        If kvp.Value IsNot Nothing Then
            Try
                kvp.Value.pClose()
                If cloudConnActive Then
                    Dim port As Integer
                    If L4ToGrpcBridge.GetUdpDataStreamLocalPort(kvp.Key, 60000, port) Then
                        If (Not appModel.fbIsProjectOpen) OrElse (appModel.fbIsProjectOpen AndAlso General.Sistema.fbFreeIP(kvp.Key)) Then
                            L4ToGrpcBridge.RemoveUdpDataStream(kvp.Key, 60000)
                        End If
                    End If
                End If

            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each main routine sends the same request to L4ToGrpcBridge when cloudConnActive is set and
    ''' to appDiscover otherwise. Nothing for both bounds is the same request that
    ''' mainSetDiscoverall sends.
    ''' </summary>
    Friend Sub mainStartDiscover()

        If cloudConnActive Then
            L4ToGrpcBridge.StartDiscoverDevices(Nothing, Nothing)
        Else
            appDiscover.StartDiscover(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other routines, this one checks its target for Nothing, so it does not throw when
    ''' the selected transport object has not been created.
    ''' </summary>
    Friend Sub mainStopDiscover()

        If cloudConnActive Then
            If L4ToGrpcBridge IsNot Nothing Then
                L4ToGrpcBridge.StopDiscoverDevices()
            End If
        Else
            If appDiscover IsNot Nothing Then
                appDiscover.StopDiscover()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The bridge takes a range only when a scan starts, so a new range is applied by stopping and
    ''' restarting. The local object receives the range directly.
    ''' </summary>
    Friend Sub mainSetDiscoverFromHereToThere(ByVal startIp As String, ByVal endIp As String)
        If cloudConnActive Then
            L4ToGrpcBridge.StopDiscoverDevices()
            L4ToGrpcBridge.StartDiscoverDevices(startIp, endIp)
        Else
            appDiscover.pSetDiscoverFromHereToThere(startIp, endIp)
        End If
    End Sub
    ''' <summary>
    ''' A single IP goes to the bridge as a range whose start and end are both that IP.
    ''' </summary>
    Friend Sub mainSetDiscoverThis(ip As String)
        If cloudConnActive Then
            L4ToGrpcBridge.StopDiscoverDevices()
            L4ToGrpcBridge.StartDiscoverDevices(ip, ip)
        Else
            appDiscover.pSetDiscoverThis(ip)
        End If
    End Sub
    Friend Sub mainSetDiscoverall()
        If cloudConnActive Then
            L4ToGrpcBridge.StopDiscoverDevices()
            L4ToGrpcBridge.StartDiscoverDevices(Nothing, Nothing)
        Else
            appDiscover.pSetDiscoverall()
        End If
    End Sub
    Friend Sub mainIdentifyDevice(ByVal deviceMAC As String, ByVal deviceIP As String)
        If cloudConnActive Then
            L4ToGrpcBridge.DiscoverDeviceIdentify(deviceMAC, deviceIP)
        Else
            appDiscover.pIdentifyDevice(deviceMAC, deviceIP)
        End If
    End Sub
    Friend Sub mainChangeDeviceIP(ByVal deviceMAC As String, ByVal deviceIP As String, newIP As String)
        If cloudConnActive Then
            L4ToGrpcBridge.DiscoverDeviceChangeIp(deviceMAC, deviceIP, newIP)
        Else
            appDiscover.pChangeDeviceIP(deviceMAC, deviceIP, newIP)
        End If
    End Sub
    Friend Sub mainDiscoverFactoryReset(ByVal deviceMAC As String, ByVal deviceIP As String)
        If cloudConnActive Then
            L4ToGrpcBridge.DiscoverDeviceFactoryReset(deviceMAC, deviceIP)
        Else
            appDiscover.pDiscoverFactoryReset(deviceMAC, deviceIP)
        End If
    End Sub
#End Region

#Region "MenuDiscover"
    Friend Sub hGui_DeviceDiscoverShowWindow()
        clsNEOcGUI.frmDiscover.pDeviceDiscoverShowWindow()
    End Sub
    ''' <summary>
    ''' Stop, pCleanOnlineNeoMasters and start run in this order, so the clean step happens while no
    ''' scan is running.
    ''' </summary>
    Friend Sub hGui_DeviceDiscoverStart()
        mainStopDiscover()
        pCleanOnlineNeoMasters()
        mainStartDiscover()
    End Sub
    Friend Sub hGui_DeviceDiscoverStop()
        mainStopDiscover()
        pCleanOnlineNeoMasters()
    End Sub


    ''' <summary>
    ''' Clears the live list first so devices from the previous range do not linger, then saves both
    ''' bounds to the exe config. Both appSettings keys must already exist, because Settings(key)
    ''' returns Nothing for a missing key. RefreshSection makes later AppSettings reads see the
    ''' saved values.
    ''' </summary>
    Friend Sub hGui_DiscoverFromHereToThere(ByVal startIp As String, ByVal endIp As String)
        If clsNEOcGUI.frmDiscover.fbVisible Then
            clsNEOcGUI.frmDiscover.pClearLiveDevices()
        End If
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        config.AppSettings.Settings("DiscoverRemoteIp").Value = startIp
        config.AppSettings.Settings("DiscoverRemoteIp2").Value = endIp
        config.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
        mainSetDiscoverFromHereToThere(startIp, endIp)
    End Sub
    Friend Sub hGui_DiscoverThis(ByVal ip As String)
        If clsNEOcGUI.frmDiscover.fbVisible Then
            clsNEOcGUI.frmDiscover.pClearLiveDevices()
        End If
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        config.AppSettings.Settings("DiscoverRemoteIp").Value = ip
        config.AppSettings.Settings("DiscoverRemoteIp2").Value = ip
        config.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
        mainSetDiscoverThis(ip)
    End Sub

    ''' <summary>
    ''' Leaves the saved range settings untouched, so the last stored remote range stays in the
    ''' config.
    ''' </summary>
    Friend Sub hGui_DiscoverAll()
        If clsNEOcGUI.frmDiscover.fbVisible Then
            clsNEOcGUI.frmDiscover.pClearLiveDevices()
        End If
        mainSetDiscoverall()
    End Sub

#End Region

#Region "DiscoveredDevices"

    ''' <summary>
    ''' Copies the report field by field and stamps lastSeen with the local time at receipt. The
    ''' record is forwarded only if clsDiscover.fbCheckDeviceDiscovered accepts it.
    ''' </summary>
    Friend Sub hCloudDiscover_AddDiscovered(ByVal sender As Object, dd As Core.DiscoveredPlusDevice)
        Dim s As clsDiscover.sDISCOVERED_DEVICE
        s.type = dd.Type
        s.model = dd.Model
        s.key = dd.Key
        s.ip = dd.Ip
        s.ACSIdir = dd.Acsidir
        s.ACSIprio = dd.Acsiprio
        s.mac = dd.Mac
        s.serial = dd.Serial
        s.versionFW = dd.Versionfw
        s.location = dd.Location
        s.description = dd.Description
        s.lastSeen = Now().ToString(DateFormat & " HH:mm:ss", clsNEOcGUI.currentCulture)
        s.ldadisc = dd.Ldadisc
        s.ACSIversion = dd.Acsiversion
        s.isZALROVIO = dd.Isacsi

        ' ZALROVIO devices report a type code. Their model name is derived from that code, and unknown
        ' codes become STR_SYS_UNKNOWN.
        If s.isZALROVIO Then
            Select Case dd.Type
                Case "mpsmic"
                    s.model = STR_SYS_MIC_PA
                Case "mpsmicplus"
                    s.model = STR_SYS_MIC_PA_PLUS
                Case "vapmic"
                    s.model = STR_SYS_MIC_E
                Case "neomaster"
                    s.model = STR_SYS_CTRL_8060
                Case "one"
                    s.model = STR_SYS_ONE
                Case "nexoacsi"
                    s.model = STR_SYS_NEXO
                Case "vapdemic"
                    s.model = STR_SYS_VAP1FES
                Case Else
                    s.model = STR_SYS_UNKNOWN
            End Select
        End If
        ' A 4500_L model without a trailing + is classified by firmware. With versionFW "v03.01.2"
        ' it becomes type neoextensionplus with the plus model name, while "v03.00.9" gives
        ' neoextension. hDiscover_AddDiscovered applies the same rule again to every report.
        If s.model.ToLower.StartsWith(STR_SYS_EXT_4500_L.ToLower) AndAlso Not s.model.EndsWith("+") Then
            If s.versionFW.StartsWith("v03.01") Then
                s.type = "neoextensionplus"
                s.model = STR_SYS_EXT_4500_L_PLUS
            Else
                s.type = "neoextension"
            End If
        End If

        If clsDiscover.fbCheckDeviceDiscovered(s) Then
            hDiscover_AddDiscovered(s)
        End If
    End Sub
    ''' <summary>
    ''' Works in two locked phases. The first normalizes the record and updates masters and project
    ''' keys; the second shows the device and stores it. An exception in the first phase marks the
    ''' device unknown, which skips the second. If the mutex is not obtained within 10 ms, the first
    ''' phase is skipped and the device is shown and stored as received.
    ''' </summary>
    Friend Sub hDiscover_AddDiscovered(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)
        Dim segs() As String = New String() {}
        Dim realMac As String = String.Empty
        Dim discoveredUnknown As Boolean = False
        If mutOnlineDevices.WaitOne(10) Then
            Try
                'Aseguramos MAC correcta en las Keys
                If Not discoveredDevice.ldadisc AndAlso Not discoveredDevice.mac = String.Empty AndAlso discoveredDevice.key.StartsWith("12345678-0000-0000-0000-") Then
                    realMac = discoveredDevice.mac.Replace(":", "").ToUpper
                    Try
                        segs = discoveredDevice.key.Split("-")
                        segs(4) = realMac
                        realMac = String.Join("-", segs)
                        discoveredDevice.key = realMac
                    Catch ex As Exception

                    End Try
                End If
                ' ZALROVIO devices are stored and listed with an empty MAC.
                If discoveredDevice.isZALROVIO Then
                    discoveredDevice.mac = String.Empty
                End If
                ' A report of unknown type gets a type from its model prefix. A controller model
                ' maps to neomaster and each extension family maps to neoextension, and a trailing
                ' + picks the plus variant of either.
                If discoveredDevice.type.ToLower = STR_SYS_UNKNOWN.tolower Then
                    If discoveredDevice.model.ToLower.StartsWith(STR_SYS_CTRL_8060.ToLower) Then
                        If discoveredDevice.model.EndsWith("+") Then
                            discoveredDevice.type = "neomasterplus"
                        Else
                            discoveredDevice.type = "neomaster"
                        End If
                    ElseIf discoveredDevice.model.ToLower.StartsWith(STR_SYS_EXT_4250.ToLower) Then
                        If discoveredDevice.model.EndsWith("+") Then
                            discoveredDevice.type = "neoextensionplus"
                        Else
                            discoveredDevice.type = "neoextension"
                        End If
                    ElseIf discoveredDevice.model.ToLower.StartsWith(STR_SYS_EXT_4500.ToLower) Then
                        If discoveredDevice.model.EndsWith("+") Then
                            discoveredDevice.type = "neoextensionplus"
                        Else
                            discoveredDevice.type = "neoextension"
                        End If
                    ElseIf discoveredDevice.model.ToLower.StartsWith(STR_SYS_EXT_4500_L.ToLower) Then
                        If discoveredDevice.model.EndsWith("+") Then
                            discoveredDevice.type = "neoextensionplus"
                        Else
                            discoveredDevice.type = "neoextension"
                        End If
                    ElseIf discoveredDevice.model.ToLower.StartsWith(STR_SYS_EXT_8250.ToLower) Then
                        If discoveredDevice.model.EndsWith("+") Then
                            discoveredDevice.type = "neoextensionplus"
                        Else
                            discoveredDevice.type = "neoextension"
                        End If
                    End If
                End If
                If discoveredDevice.model.ToLower.StartsWith(STR_SYS_EXT_4500_L.ToLower) AndAlso Not discoveredDevice.model.EndsWith("+") Then
                    If discoveredDevice.versionFW.StartsWith("v03.01") Then
                        discoveredDevice.type = "neoextensionplus"
                        discoveredDevice.model = STR_SYS_EXT_4500_L_PLUS
                    Else
                        discoveredDevice.type = "neoextension"
                    End If
                End If

                If discoveredDevice.type = "neomaster" OrElse discoveredDevice.type = "neomasterplus" Then
                    If Not colOnlineNeoMasters.Keys.Contains(discoveredDevice.ip) Then
                        Dim neoMaster As New MELDAREL.Device.NEO240EN
                        neoMaster.foSetTimeAutoUpdateEnable(False)
                        If cloudConnActive Then
                            Dim port As Integer = -1
                            If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(discoveredDevice.ip, 60000, port) Then
                                L4ToGrpcBridge.AddUdpDataStream(discoveredDevice.ip, 60000, port)
                            End If
                            neoMaster.foConnect("127.0.0.1", port, False, fsGetAppNameAndVersion(False))
                        Else
                            neoMaster.foConnect(discoveredDevice.ip, 60000, False, fsGetAppNameAndVersion(False))
                        End If
                        neoMaster.SetParameterSyncEnable(Device.NEO240EN.NEO_DATA_VERSIONS._1234, False) 'Desactivamos tots
                        neoMaster.SetParameterSyncEnable(Device.NEO240EN.NEO_DATA_VERSIONS.ZALROVIO_SerialNumber, True)
                        neoMaster.SetParameterSyncEnable(Device.NEO240EN.NEO_DATA_VERSIONS.ZALROVIO_Discovered, True)
                        neoMaster.pSetOnline(False, 0, 0, Device.NEO240EN.NEO_UDP_CLIENT_RESET_COUNTERS_IN_SECS)
                        colOnlineNeoMasters.Add(discoveredDevice.ip, neoMaster)
                    Else
                        ' A master already tracked at this IP is not reconnected; only its UDP
                        ' client is switched to runtime mode.
                        colOnlineNeoMasters.Item(discoveredDevice.ip).foSetUdpClientRuntimeMode(True)
                    End If
                    ' The first linked project master at the same IP whose key still starts with
                    ' REPLACEME takes the discovered key, both in the GUI and in the system.
                    ' ZALROVIO and VCC parameters are then refreshed.
                    If General.Sistema IsNot Nothing AndAlso Not discoveredDevice.key = String.Empty Then
                        For Each e As IEquipment In General.Sistema.Equipment
                            If e.Type = "neomaster" OrElse e.Type = "neomasterplus" Then
                                If CType(e, NEO).IP = discoveredDevice.ip AndAlso e.Linked And e.Key.StartsWith("REPLACEME") Then
                                    appGUI.pEquipment_ChangeKey(e.Key, discoveredDevice.key)
                                    General.Sistema.replaceEquipmentKey(e.Key, discoveredDevice.key)
                                    pUpdateZalrovioAndVCCDevicesParams()
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
                ' AndAlso binds tighter than OrElse, so the address check applies only to nexoacsi
                ' and unknown types. mpsmic, mpsmicplus, vapmic and vapdemic enter whatever their
                ' ACSIdir is.
                If discoveredDevice.type = "mpsmic" OrElse discoveredDevice.type = "mpsmicplus" OrElse discoveredDevice.type = "vapmic" OrElse discoveredDevice.type = "vapdemic" OrElse
                    discoveredDevice.type = "nexoacsi" AndAlso discoveredDevice.ACSIdir > 0 OrElse (discoveredDevice.type = STR_SYS_UNKNOWN AndAlso discoveredDevice.ACSIdir > 0) Then
                    ' ZALROVIO devices are resolved through the master tracked at the same IP. Without
                    ' that master the device counts as unknown and is neither shown nor listed.
                    If colOnlineNeoMasters.Keys.Contains(discoveredDevice.ip) Then
                        With colOnlineNeoMasters.Item(discoveredDevice.ip)
                            If .NeoConfig.zalrovio.discovered IsNot Nothing Then
                                ' The entry whose addr matches ACSIdir appends its pending
                                ' firmware to versionFW. For example, v1.0 with next version v1.1
                                ' at 40 shows "v1.0  -->  v1.1 [40%]", and a progress of 0 adds no
                                ' percentage. The bus runtime mode sets ACSIversion; any other
                                ' mode leaves the reported value.
                                For I = 0 To .NeoConfig.zalrovio.discovered.Length - 1
                                    If discoveredDevice.ACSIdir = .NeoConfig.zalrovio.discovered(I).addr Then
                                        If .NeoConfig.zalrovio.discovered(I).fwNextVer <> String.Empty Then
                                            discoveredDevice.versionFW &= "  -->  " & .NeoConfig.zalrovio.discovered(I).fwNextVer
                                            If .NeoConfig.zalrovio.discovered(I).fwProgress > 0 Then
                                                discoveredDevice.versionFW &= " [" & .NeoConfig.zalrovio.discovered(I).fwProgress.ToString & "%]"
                                            End If
                                        End If
                                        If .NeoConfig.zalrovio.busRuntimeMode = Device.NEO240EN.BUS_RUNTIME_MODE.ZALROVIO_x Then
                                            discoveredDevice.ACSIversion = Device.NEO240EN.ZALROVIO_VERSION.VER1
                                        ElseIf .NeoConfig.zalrovio.busRuntimeMode = Device.NEO240EN.BUS_RUNTIME_MODE.ZALROVIO_Axo Then
                                            discoveredDevice.ACSIversion = Device.NEO240EN.ZALROVIO_VERSION.VER2
                                        End If
                                    End If
                                Next
                            End If
                        End With
                    Else
                        discoveredUnknown = True
                    End If
                ElseIf discoveredDevice.type = "neoextension" OrElse discoveredDevice.type = "neoextensionplus" Then
                    If General.Sistema IsNot Nothing AndAlso Not discoveredDevice.key = String.Empty Then
                        For Each e As IEquipment In General.Sistema.Equipment
                            If e.Type = "neoextension" OrElse e.Type = "neoextensionplus" Then
                                If CType(e, NEOExtension).IP = discoveredDevice.ip AndAlso e.Linked And e.Key.StartsWith("REPLACEME") Then
                                    appGUI.pEquipment_ChangeKey(e.Key, discoveredDevice.key)
                                    General.Sistema.replaceEquipmentKey(e.Key, discoveredDevice.key)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                discoveredUnknown = True
            Finally
                mutOnlineDevices.ReleaseMutex()
            End Try
        End If

        ' Each window is updated only while it is visible. The list entry with the same MAC is
        ' removed before adding, so each MAC holds the latest report. If the 10 ms wait fails, the
        ' windows still show the device but the list keeps its old entry.
        If Not discoveredUnknown Then '******************* (no és un dispositiu desconegut)
            If clsNEOcGUI.frmDiscover.fbVisible Then
                clsNEOcGUI.frmDiscover.pUpdateLiveDevices(discoveredDevice)
            End If
            If clsNEOcGUI.frmFirmware.fbVisible Then
                clsNEOcGUI.frmFirmware.pUpdateLiveDevice(discoveredDevice)
            End If

            'AddDiscoveredDeviceToList
            If mutOnlineDevices.WaitOne(10) Then
                Try
                    If colOnlineDevices.Contains(discoveredDevice.mac) Then colOnlineDevices.Remove(discoveredDevice.mac)

                    colOnlineDevices.Add(discoveredDevice, discoveredDevice.mac, Nothing, Nothing)
                Catch ex As Exception

                Finally
                    mutOnlineDevices.ReleaseMutex()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Waits for the mutex without a timeout, then collects copies of every non-ZALROVIO entry
    ''' whose ip equals ipAddr. A Nothing entry is read as an empty record.
    ''' </summary>
    Friend Function getOnlineDevicesByIP(ByVal ipAddr As String) As clsDiscover.sDISCOVERED_DEVICE()
        Dim devCount = colOnlineDevices.Count
        Dim dispositivosEncontrados() As clsDiscover.sDISCOVERED_DEVICE = {}
        Dim sDevice As clsDiscover.sDISCOVERED_DEVICE

        mutOnlineDevices.WaitOne()
        Try
            For Each raw_sDevice As Object In colOnlineDevices
                If Not raw_sDevice Is Nothing Then
                    sDevice = DirectCast(raw_sDevice, clsDiscover.sDISCOVERED_DEVICE)
                Else
                    sDevice = New clsDiscover.sDISCOVERED_DEVICE
                End If
                If sDevice.ip = ipAddr And sDevice.isZALROVIO = False Then
                    ' The array grows by one for each match. The result is empty when no non-ZALROVIO
                    ' device has this IP.
                    ReDim Preserve dispositivosEncontrados(dispositivosEncontrados.Length)
                    dispositivosEncontrados(dispositivosEncontrados.Length - 1) = sDevice
                End If
            Next
        Finally
            mutOnlineDevices.ReleaseMutex()
        End Try
        Return dispositivosEncontrados
    End Function
#End Region

#Region "IdentifyChangeIP"
    Friend Sub hGui_IdentifyDevice(ByVal deviceMAC As String, ByVal deviceIP As String)
        ' An IP of the form "masterIP@address" refers to an ZALROVIO device. It is identified through
        ' its tracked master, and nothing happens if that master is not tracked.
        Dim segs() As String = deviceIP.Split("@")
        If segs.Length = 2 Then
            If colOnlineNeoMasters.Keys.Contains(segs(0)) Then
                colOnlineNeoMasters.Item(segs(0)).foSetZalrovioIdentifyDevice(segs(1))
            End If
        Else
            mainIdentifyDevice(deviceMAC, deviceIP)
        End If
    End Sub
    ''' <summary>
    ''' Nothing is sent unless the user answers Yes to the warning, which shows both the current and
    ''' the new IP.
    ''' </summary>
    Friend Sub hGui_ChangeDeviceIP(ByVal deviceMAC As String, ByVal deviceIP As String, newIP As String)
        If clsNEOcGUI.foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoDiscoverCambiarIP, deviceIP, newIP), STR_APP_NAME, clsFrmDialog.Image.Warning) = DialogResult.Yes Then
            mainChangeDeviceIP(deviceMAC, deviceIP, newIP)
        End If
    End Sub
    ''' <summary>
    ''' A factory reset has the same Yes confirmation gate before anything is sent.
    ''' </summary>
    Friend Sub hGui_DiscoverFactoryReset(ByVal deviceMAC As String, ByVal deviceIP As String)
        If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoConfiguracionDeFabrica, STR_APP_NAME, clsFrmDialog.Image.Warning) = DialogResult.Yes Then
            mainDiscoverFactoryReset(deviceMAC, deviceIP)
        End If
    End Sub
#End Region
    Friend Function fbCustomIpCheck(ByVal ip As String) As Boolean
        Dim ip4 As IPAddress = Nothing
        If ip = "255.255.255.255" Then
            Return False
        End If
        If ip = "0.0.0.0" Then
            Return False
        End If
        If Not ip.Split(".").Length = 4 Then
            Return False
        End If
        If Not IPAddress.TryParse(ip, ip4) Then
            Return False
        End If

        Return True
    End Function

End Module

''' <summary>
''' Runs device discovery and turns discovered devices into project equipment. Each low-level action
''' goes either through L4ToGrpcBridge, when cloudConnActive is set, or through appDiscover. Two
''' shared registries hold state: colOnlineDevices keeps the latest sighting per MAC and is guarded
''' by mutOnlineDevices, and colOnlineNeoMasters keeps one live NEO240EN connection per master IP. A
''' sighting enters through hCloudDiscover_AddDiscovered or hDiscover_AddDiscovered, where its key,
''' type and model are normalised and masters get a connection; it then goes to the discover and
''' firmware forms and into colOnlineDevices. The GUI handlers use those sightings to add, import,
''' assign or unassign equipment in Sistema, and pUpdateZalrovioAndVCCDevicesParams then re-keys
''' ZALROVIO items under the main master.
''' </summary>
Module mdlDiscover

#Region "Declarations"
  ''' <summary>
  ''' Keyed by the sighting's MAC string. hDiscover_AddDiscovered removes an entry before adding it
  ''' again, so each MAC keeps only its most recent sighting.
  ''' </summary>
  Friend colOnlineDevices As Collection ' To clsDiscover.sDISCOVERED_DEVICE
  ''' <summary>
  ''' Guards colOnlineDevices. In hDiscover_AddDiscovered it is also held while colOnlineNeoMasters
  ''' is read and extended.
  ''' </summary>
  Friend mutOnlineDevices As Threading.Mutex
  '
  Friend colOnlineNeoMasters As Dictionary(Of String, MELDAREL.Device.NEO240EN)
  '
  'ESTILOS
  '
  Friend COLOR_IP_OK = Drawing.Color.FromArgb(255, 255, 255, 255)
  Friend COLOR_IP_WRONG = Drawing.Color.FromArgb(255, 255, 160, 160)
  Friend COLOR_TBX_DISABLED = Drawing.Color.FromArgb(255, 224, 224, 224)
  '
#End Region
  '
#Region "General Functions"

  Friend DISCOVER_TMR_DEVICE_TIMEOUT = 5000
  Friend DISCOVER_DEVICE_TIMEOUT_SECS = 30

  ''' <summary>
  ''' Each master gets its own thread running pReleaseMaster, and the dictionary is cleared straight
  ''' away, so it is empty before the connections have finished closing. On Error Resume Next skips
  ''' any failing statement, and a null or empty dictionary therefore just ends the call.
  ''' </summary>
  Friend Sub pCleanOnlineNeoMasters()
    Dim kvp As KeyValuePair(Of String, MELDAREL.Device.NEO240EN)
    Dim thrd As Threading.Thread
    '
    On Error Resume Next
    '
    If colOnlineNeoMasters.Count > 0 Then
      For Each kvp In colOnlineNeoMasters
        ' The KeyValuePair is passed as the thread's start argument, so each thread closes exactly
        ' one master and the caller does not wait for any of them.
        thrd = New Threading.Thread(AddressOf pReleaseMaster)
        thrd.Start(kvp)
      Next
      ' A master that is seen again after this point gets a new connection object in
      ' hDiscover_AddDiscovered, even if its old connection is still closing on a release thread.
      colOnlineNeoMasters.Clear()
    End If
    '
  End Sub
  '
  Private Sub pReleaseMaster(ByVal kvp As KeyValuePair(Of String, MELDAREL.Device.NEO240EN))
    ' Closes the master connection first. Then, only on the bridge path and only when a local UDP
    ' stream exists for the master's IP, it removes that stream. Every exception is swallowed, so
    ' a failed close never reaches the release thread.
    Dim port As Integer
    '
    If kvp.Value IsNot Nothing Then
      Try
        kvp.Value.pClose()
        '
        If cloudConnActive Then
          ' GetUdpDataStreamLocalPort returns True only when a stream for this IP and port already
          ' exists, and it writes that stream's local port into port.
          If L4ToGrpcBridge.GetUdpDataStreamLocalPort(kvp.Key, NEO_DLL_PORT_UDP, port) Then
            ' The stream is kept while an open project still has equipment at this IP, because
            ' that equipment reaches the device through the same loopback port.
            If (Not appModel.fbIsProjectOpen()) OrElse (appModel.fbIsProjectOpen() AndAlso Sistema.fbFreeIP(kvp.Key)) Then
              L4ToGrpcBridge.RemoveUdpDataStream(kvp.Key, NEO_DLL_PORT_UDP, False)
            End If
          End If
        End If
        '
      Catch ex As Exception
      End Try
    End If
  End Sub
  '
  Friend Sub mainStartDiscover()
    ' Each main* routine picks the transport once per call from cloudConnActive, so switching that
    ' flag changes where the next call goes.
    If cloudConnActive Then
      L4ToGrpcBridge.StartDiscoverDevices()
    Else
      appDiscover.StartDiscover()
    End If
  End Sub
  '
  Friend Sub mainStopDiscover()
    ' Unlike start, stop checks for a missing bridge or appDiscover object and then does nothing.
    ' This lets hGui_DeviceDiscoverStart call it before anything has been created.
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
  '
  Friend Sub mainSetDiscoverFromHereToThere(ByVal startIp As String, ByVal endIp As String)
    ' On the bridge path the range is applied by stopping discovery and starting it again with the
    ' new bounds. On the appDiscover path the range is handed to the running discoverer.
    If cloudConnActive Then
      L4ToGrpcBridge.StopDiscoverDevices()
      L4ToGrpcBridge.StartDiscoverDevices(startIp, endIp)
    Else
      appDiscover.pSetDiscoverFromHereToThere(startIp, endIp)
    End If
  End Sub
  '
  Friend Sub mainSetDiscoverThis(ByVal ip As String)
    ' A single address is given to the bridge as a one-argument restart. appDiscover receives it
    ' through its own setter.
    If cloudConnActive Then
      L4ToGrpcBridge.StopDiscoverDevices()
      L4ToGrpcBridge.StartDiscoverDevices(ip)
    Else
      appDiscover.pSetDiscoverThis(ip)
    End If
  End Sub
  '
  Friend Sub mainSetDiscoverall()
    ' Restarting the bridge with no arguments goes back to discovering everything, which drops any
    ' earlier range or single IP.
    If cloudConnActive Then
      L4ToGrpcBridge.StopDiscoverDevices()
      L4ToGrpcBridge.StartDiscoverDevices()
    Else
      appDiscover.pSetDiscoverall()
    End If
  End Sub
  '
  Friend Sub mainIdentifyDevice(ByVal deviceMAC As String, ByVal deviceIP As String)
    ' Identify, change-IP and factory-reset are passed through unchanged. The confirmation dialogs
    ' belong to the hGui_* callers.
    If cloudConnActive Then
      L4ToGrpcBridge.DiscoverDeviceIdentify(deviceMAC, deviceIP)
    Else
      appDiscover.pIdentifyDevice(deviceMAC, deviceIP)
    End If
  End Sub
  '
  Friend Sub mainChangeDeviceIP(ByVal deviceMAC As String, ByVal deviceIP As String, ByVal newIP As String)
    If cloudConnActive Then
      L4ToGrpcBridge.DiscoverDeviceChangeIp(deviceMAC, deviceIP, newIP)
    Else
      appDiscover.pChangeDeviceIP(deviceMAC, deviceIP, newIP)
    End If
  End Sub
  '
  Friend Sub mainDiscoverFactoryReset(ByVal deviceMAC As String, ByVal deviceIP As String)
    If cloudConnActive Then
      L4ToGrpcBridge.DiscoverDeviceFactoryReset(deviceMAC, deviceIP)
    Else
      appDiscover.pDiscoverFactoryReset(deviceMAC, deviceIP)
    End If
  End Sub
  '
#End Region
  '
#Region "GUI interface"
  '
  Friend Sub hGui_DeviceDiscoverShowWindow()
    frmDiscover.pDeviceDiscoverShowWindow()
  End Sub
  '
  Friend Sub hGui_DeviceDiscoverStart()
    ' The order matters. Stopping first means no new sightings reach colOnlineNeoMasters while it
    ' is being cleared, and the restart then rebuilds the master connections from fresh sightings.
    mainStopDiscover()
    pCleanOnlineNeoMasters()
    mainStartDiscover()
  End Sub
  '
  Friend Sub hGui_DeviceDiscoverStop()
    ' Stopping also releases every master connection, so a later start begins with an empty
    ' colOnlineNeoMasters.
    mainStopDiscover()
    pCleanOnlineNeoMasters()
  End Sub
  '
  Friend Sub hGui_DiscoverFromHereToThere(ByVal startIp As String, ByVal endIp As String)
    ' The live list is cleared first so that devices found under the old range do not stay on
    ' screen next to the new results.
    If frmDiscover.fbVisible() Then
      frmDiscover.pClearLiveDevices()
    End If
    ' The range is written to the executable's appSettings. The keys DiscoverRemoteIp and
    ' DiscoverRemoteIp2 must already exist there, because Settings.Item returns Nothing for an
    ' absent key.
    Dim configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
    configuration.AppSettings.Settings.Item("DiscoverRemoteIp").Value = startIp
    configuration.AppSettings.Settings.Item("DiscoverRemoteIp2").Value = endIp
    '
    configuration.Save(System.Configuration.ConfigurationSaveMode.Modified)
    ' Without RefreshSection, later ConfigurationManager.AppSettings reads in this process would
    ' still return the cached values from before the save.
    System.Configuration.ConfigurationManager.RefreshSection("appSettings")
    mainSetDiscoverFromHereToThere(startIp, endIp)
  End Sub
  '
  Friend Sub hGui_DiscoverThis(ByVal ip As String)
    If frmDiscover.fbVisible() Then
      frmDiscover.pClearLiveDevices()
    End If
    Dim configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
    ' A single address is stored as both ends of the range, so the saved settings describe a range
    ' that starts and ends at that one IP.
    configuration.AppSettings.Settings.Item("DiscoverRemoteIp").Value = ip
    configuration.AppSettings.Settings.Item("DiscoverRemoteIp2").Value = ip
    '
    configuration.Save(System.Configuration.ConfigurationSaveMode.Modified)
    System.Configuration.ConfigurationManager.RefreshSection("appSettings")
    mainSetDiscoverThis(ip)
  End Sub
  '
  Friend Sub hGui_DiscoverAll()
    ' Discover-all leaves the saved range settings unchanged.
    If frmDiscover.fbVisible() Then
      frmDiscover.pClearLiveDevices()
    End If
    mainSetDiscoverall()
  End Sub
  '
  Friend Sub hCloudDiscover_AddDiscovered(sender As Object, dd As Core.DiscoveredPlusDevice)
    ' Copies a bridge DiscoveredPlusDevice into a local sDISCOVERED_DEVICE. The record is a value
    ' type, since its fields are set without New. The method then fixes the model and type the
    ' same way appDiscover records are handled, and forwards the record only when
    ' clsDiscover.fbCheckDeviceDiscovered accepts it.
    Dim discoveredDevice As clsDiscover.sDISCOVERED_DEVICE
    '
    discoveredDevice.type = dd.Type
    discoveredDevice.model = dd.Model
    discoveredDevice.key = dd.Key
    discoveredDevice.ip = dd.Ip
    discoveredDevice.ACSIdir = dd.Acsidir
    discoveredDevice.ACSIprio = dd.Acsiprio
    discoveredDevice.mac = dd.Mac
    discoveredDevice.serial = dd.Serial
    discoveredDevice.versionFW = dd.Versionfw
    discoveredDevice.location = dd.Location
    discoveredDevice.description = dd.Description
    ' lastSeen is the local time when the record arrives here, formatted with DateFormat followed
    ' by " HH:mm:ss" in currentCulture. It is not taken from the bridge record.
    discoveredDevice.lastSeen = Now.ToString(DateFormat & " HH:mm:ss", currentCulture)
    discoveredDevice.ldadisc = dd.Ldadisc
    discoveredDevice.ACSIversion = dd.Acsiversion
    ' The bridge's Isacsi flag becomes isZALROVIO. Everything that follows, including the
    ' empty-MAC rule in hDiscover_AddDiscovered, depends on it.
    discoveredDevice.isZALROVIO = dd.Isacsi
    '
    If discoveredDevice.isZALROVIO Then
      ' For ZALROVIO sightings the bridge model text is thrown away and replaced by a display
      ' constant chosen from the type string. Any type not listed here becomes STR_SYS_UNKNOWN.
      Select Case dd.Type
        Case "mpsmic"
          discoveredDevice.model = STR_SYS_MIC_PA
        Case "mpsmicplus"
          discoveredDevice.model = STR_SYS_MIC_PA_PLUS
        Case "vapmic"
          discoveredDevice.model = STR_SYS_MIC_E
        Case "neomaster"
          discoveredDevice.model = STR_SYS_CTRL_8060
        Case "one"
          discoveredDevice.model = STR_SYS_ONE
        Case "nexoacsi"
          discoveredDevice.model = STR_SYS_NEXO
        Case "vapdemic"
          discoveredDevice.model = STR_SYS_VAP1FES
        Case Else
          discoveredDevice.model = STR_SYS_UNKNOWN
      End Select
    End If
    '
    If discoveredDevice.model.ToLower.StartsWith(STR_SYS_EXT_4500_L.ToLower) AndAlso Not discoveredDevice.model.EndsWith("+") Then
      If discoveredDevice.versionFW.StartsWith("v03.01") Then
        discoveredDevice.type = "neoextensionplus"
        discoveredDevice.model = STR_SYS_EXT_4500_L_PLUS
      Else
        discoveredDevice.type = "neoextension"
      End If
    End If
    '
    If clsDiscover.fbCheckDeviceDiscovered(discoveredDevice) Then
      hDiscover_AddDiscovered(discoveredDevice)
    End If
  End Sub

  ''' <summary>
  ''' Works in two critical sections. The first normalises the record and maintains master
  ''' connections; the second stores the record by MAC. Each WaitOne waits only 10 ms. If the first
  ''' wait times out, normalisation is skipped and check stays True, so the raw record still reaches
  ''' the forms.
  ''' </summary>
  Friend Sub hDiscover_AddDiscovered(ByVal discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)
    ' Becomes False when a ZALROVIO-type sighting has no master connection at its IP, or when the
    ' first section throws. The sighting is then neither shown nor stored.
    Dim check As Boolean = True
    Dim keyParts() As String = {}
    '
    Dim mac_a As String = String.Empty
    '
    If mutOnlineDevices.WaitOne(10) Then
      Try
        '
        If Not discoveredDevice.ldadisc AndAlso discoveredDevice.mac <> String.Empty AndAlso discoveredDevice.key.StartsWith("12345678-0000-0000-0000-") Then
          mac_a = discoveredDevice.mac.Replace(":", "").ToUpper()
          Try
            keyParts = discoveredDevice.key.Split("-")
            keyParts(4) = mac_a
            mac_a = String.Join("-", keyParts)
            discoveredDevice.key = mac_a
          Catch ex As Exception
          End Try
        End If
        '
        If discoveredDevice.isZALROVIO Then
          ' From here on, ZALROVIO devices carry an empty MAC. The MAC-keyed collection and the
          ' firmware list therefore see them without one.
          discoveredDevice.mac = String.Empty
        End If

        '
        If discoveredDevice.type.ToLower = STR_SYS_UNKNOWN.tolower Then
          ' When the type is unknown it is inferred from the model prefix, ignoring case, and a
          ' trailing "+" picks the plus type. The first matching prefix wins, but every extension
          ' branch assigns the same pair of types, so the order of those branches does not change
          ' the result.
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

        ' The 4500_L firmware rule runs again here, after type inference, so it overrides whatever
        ' the unknown-type branch set. This also covers records that reach this method without
        ' going through hCloudDiscover_AddDiscovered.
        If discoveredDevice.model.ToLower.StartsWith(STR_SYS_EXT_4500_L.ToLower) AndAlso Not discoveredDevice.model.EndsWith("+") Then
          If discoveredDevice.versionFW.StartsWith("v03.01") Then
            discoveredDevice.type = "neoextensionplus"
            discoveredDevice.model = STR_SYS_EXT_4500_L_PLUS
          Else
            discoveredDevice.type = "neoextension"
          End If
        End If
        '
        If discoveredDevice.type = "neomaster" OrElse discoveredDevice.type = "neomasterplus" Then
          ' Only one connection is kept per master IP. The first sighting creates it; later
          ' sightings only switch the existing connection into UDP client runtime mode.
          If Not colOnlineNeoMasters.Keys.Contains(discoveredDevice.ip) Then
            Dim _neo As New MELDAREL.Device.NEO240EN()
            Dim _port As Integer
            '
            _neo.foSetTimeAutoUpdateEnable(False)
            If cloudConnActive Then
              _port = -1
              If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(discoveredDevice.ip, NEO_DLL_PORT_UDP, _port) Then
                L4ToGrpcBridge.AddUdpDataStream(discoveredDevice.ip, NEO_DLL_PORT_UDP, _port)
              End If
              _neo.foConnect("127.0.0.1", _port, False, fsGetAppNameAndVersion())
            Else
              _neo.foConnect(discoveredDevice.ip, NEO_DLL_PORT_UDP, False, fsGetAppNameAndVersion())
            End If
            ' Only deviceInfo and deviceEthConfig are synced. hGui_ImportSystemFromDevice relies
            ' on deviceInfo, because it reads masterBkpConfig from there.
            _neo.SetParameterSyncEnable(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS._timeAutoUpdateEnable, False)
            _neo.SetParameterSyncEnable(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.deviceInfo, True)
            _neo.SetParameterSyncEnable(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.deviceEthConfig, True)
            _neo.pSetOnline()
            ' The key is the sighting's IP. Both the ZALROVIO firmware lookup below and
            ' hGui_IdentifyDevice look masters up by that IP.
            colOnlineNeoMasters.Add(discoveredDevice.ip, _neo)
          Else
            colOnlineNeoMasters.Item(discoveredDevice.ip).foSetUdpClientRuntimeMode(True)
          End If
          '
          'Discover part of Assigning process
          If Sistema IsNot Nothing AndAlso discoveredDevice.key <> String.Empty Then
            For Each eq As IEquipment In Sistema.Equipment
              If eq.Type = "neomaster" OrElse eq.Type = "neomasterplus" Then
                If CType(eq, NEO).IP = discoveredDevice.ip AndAlso (eq.Linked And eq.Key.StartsWith("REPLACEME")) Then
                  appGUI.pEquipment_ChangeKey(eq.Key, discoveredDevice.key)
                  Sistema.replaceEquipmentKey(eq.Key, discoveredDevice.key)
                  pUpdateZalrovioAndVCCDevicesParams()
                  Exit For
                End If
              End If
            Next
          End If
        End If
        '
        If discoveredDevice.type = "mpsmic" OrElse discoveredDevice.type = "mpsmicplus" OrElse discoveredDevice.type = "vapmic" OrElse discoveredDevice.type = "vapdemic" OrElse _
           (discoveredDevice.type = "nexoacsi" AndAlso discoveredDevice.ACSIdir > 0) OrElse (discoveredDevice.type = STR_SYS_UNKNOWN AndAlso discoveredDevice.ACSIdir > 0) Then
          'si se ha discoberto un ZALROVIO
          If colOnlineNeoMasters.Keys.Contains(discoveredDevice.ip) Then
            ' A ZALROVIO-type sighting is kept only when a master connection exists at the same
            ' IP, and it is enriched from that master's discovered table. Example: versionFW
            ' "v1.0", fwNextVer "v1.1" and fwProgress 40 give "v1.0  -->  v1.1 [40%]"; with
            ' progress 0 the bracket is left out.
            Dim _neo As MELDAREL.Device.NEO240EN = colOnlineNeoMasters.Item(discoveredDevice.ip)
            If _neo.NeoConfig.zalrovio.discovered IsNot Nothing Then
              ' The loop does not stop at the first match, so every table entry with this bus
              ' address appends its own firmware suffix.
              For i As Integer = 0 To _neo.NeoConfig.zalrovio.discovered.Length - 1
                If discoveredDevice.ACSIdir = _neo.NeoConfig.zalrovio.discovered(i).addr Then
                  If _neo.NeoConfig.zalrovio.discovered(i).fwNextVer <> String.Empty Then
                    discoveredDevice.versionFW &= "  -->  " & _neo.NeoConfig.zalrovio.discovered(i).fwNextVer
                    If _neo.NeoConfig.zalrovio.discovered(i).fwProgress > 0 Then
                      discoveredDevice.versionFW &= " [" & _neo.NeoConfig.zalrovio.discovered(i).fwProgress.ToString & "%]"
                    End If
                  End If
                  ' The ZALROVIO version reported by discovery is overwritten from the master's bus
                  ' runtime mode. Other modes leave it as discovered.
                  If _neo.NeoConfig.zalrovio.busRuntimeMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_ACSINET Then   '  1
                    discoveredDevice.ACSIversion = 1
                  ElseIf _neo.NeoConfig.zalrovio.busRuntimeMode = MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES.ZALROVIO_BUS_MODE_ZALROVIO2_SECONDARY Then  '  2
                    discoveredDevice.ACSIversion = 2
                  End If
                End If
              Next
            End If
            _neo = Nothing
          Else
            check = False
          End If
        ElseIf discoveredDevice.type = "neoextension" OrElse discoveredDevice.type = "neoextensionplus" Then
          ' Extensions complete a pending "REPLACEME" assignment the same way masters do, but
          ' ZALROVIO items are not re-keyed afterwards.
          If Sistema IsNot Nothing AndAlso discoveredDevice.key <> String.Empty Then
            '
            For Each eq As IEquipment In Sistema.Equipment
              If eq.Type = "neoextension" OrElse eq.Type = "neoextensionplus" Then
                If CType(eq, NEOExtension).IP = discoveredDevice.ip AndAlso (eq.Linked And eq.Key.StartsWith("REPLACEME")) Then
                  appGUI.pEquipment_ChangeKey(eq.Key, discoveredDevice.key)
                  Sistema.replaceEquipmentKey(eq.Key, discoveredDevice.key)
                  Exit For
                End If
              End If
            Next
          End If
        End If
        '
      Catch ex As Exception
        ' Any exception in the first section drops this sighting, and Finally releases the mutex
        ' on both the normal path and the exception path.
        check = False
      Finally
        mutOnlineDevices.ReleaseMutex()
      End Try
    End If
    '
    If Not check Then GoTo exit_

    '
    If frmDiscover.fbVisible() Then

      ' The forms are updated outside the mutex and receive this method's normalised copy. Because
      ' the record is a value type passed ByVal, the caller's copy is not changed.
      frmDiscover.pUpdateLiveDevices(discoveredDevice)
    End If
    '
    If frmFirmware.fbVisible() Then

      frmFirmware.pUpdateLiveDevice(discoveredDevice)
    End If
    '
    If mutOnlineDevices.WaitOne(10) Then
      Try
        If colOnlineDevices.Contains(discoveredDevice.mac) Then colOnlineDevices.Remove(discoveredDevice.mac)
        colOnlineDevices.Add(discoveredDevice, discoveredDevice.mac)
      Catch exx As Exception
      Finally
        mutOnlineDevices.ReleaseMutex()
      End Try
    End If
    '
exit_:
    '
    Exit Sub
  End Sub
  '
  Friend Sub hGui_AddNewLiveEquipment(ByVal dd As clsDiscover.sDISCOVERED_DEVICE)
    Dim devicePar As MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS
    Dim deviceModel As MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS

    ' Under On Error Resume Next a failing statement is skipped and the next one runs. This is why
    ' every path, including a failed dialog or conversion, still reaches the mutEquipment release
    ' at exit_.
    On Error Resume Next
    '
    Dim check As Boolean = True
    Dim isPlus As Boolean = False
    '
    mutEquipment.WaitOne()
    '
    With appModel.foGetProjectSystem()
      Select Case dd.type
        Case "neomaster", "neomasterplus"
          ' The project system must allow another device of this type before anything else is
          ' checked. The other results only show a dialog.
          Select Case .IsPossibleAddEquipment(dd.type)
            Case Sys.ADD_EQUIPMENT_RESULT.OK
              Select Case dd.model
                Case STR_SYS_CTRL_8060_PLUS, STR_SYS_CTRL_8060, STR_SYS_CTRL_8060_STANDALONE
                  If dd.type = "neomasterplus" Then
                    isPlus = True
                  End If
                  ' The description text, not the model, decides the device parameter. Any
                  ' description containing "controller", in any case, selects
                  ' SYSTEM_CONTROLLER_8060; every other description selects the stand-alone model.
                  If dd.description.ToLower.Contains("controller") Then
                    devicePar = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060
                  Else
                    devicePar = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE
                  End If
                  '
                  If isPlus AndAlso .WorkMode = Sys.WorkingMode.ONLINE AndAlso .SysStatus.SysCtrlDefined Then
                    foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    check = False
                  End If
                Case Else
                  foShowOkDialog(My.Resources.StringResources.ErrorModeloDeEquipoDesconocido, STR_APP_NAME, clsFrmDialog.Image.Warning)
                  check = False
              End Select
              If check Then
                ' The sighting's IP must not already be used by project equipment.
                If .fbFreeIP(dd.ip) Then
                  Dim _nx As New NEO(devicePar, fsGetAppNameAndVersion(), isPlus)
                  _nx.Name = .getOrdinalNameEquipment(fsGetScreenModelNamesFromInnerModelNames(dd.model), _nx.Id)

                  ' On the bridge path the equipment's DLL traffic goes to the loopback address at
                  ' the stream's local port, which is created here if it does not exist yet.
                  If cloudConnActive Then
                    Dim port As Integer = -1
                    If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(dd.ip, NEO_DLL_PORT_UDP, port) Then
                      L4ToGrpcBridge.AddUdpDataStream(dd.ip, NEO_DLL_PORT_UDP, port)
                    End If
                    _nx.ECloudEnabled = True
                    _nx.ECloudAddress = "127.0.0.1"
                    _nx.ECloudPort = port
                  End If

                  _nx.IP = dd.ip
                  _nx.Description = dd.description
                  _nx.Model = dd.model
                  _nx.Linked = True
                  _nx.DLLReference.foSetTimeAutoUpdateEnable(TimeAutoUpdate)
                  _nx.DLLReference.pSetDefaultOfflineValues()
                  _nx.DLLReference.EventManagerActivateSubscription()
                  ' disableVAEventsRestrictions is True only when the current profile name equals
                  ' the resource string Fabricante.
                  _nx.DLLReference.disableVAEventsRestrictions = (currentProfile.fsGetProfileName() = My.Resources.StringResources.Fabricante)
                  .addEquipment(_nx)
                  ' The key comes from the sighting when it has one. Otherwise it gets a
                  ' "REPLACEME" prefix, which hDiscover_AddDiscovered swaps for the real key on
                  ' the next sighting at this IP that carries one.
                  If dd.key <> String.Empty Then
                    .replaceEquipmentKey(_nx.Key, dd.key)
                  Else
                    Dim new_key As String = "REPLACEME" + _nx.Key
                    .replaceEquipmentKey(_nx.Key, new_key)
                  End If
                  ' The attached flag that is set depends on whether the new master reports itself
                  ' as a backup. Backup masters also refresh the master-backup configuration.
                  If _nx.IsBackup Then
                    .SysStatus.SysCtrlBackupAttached = True
                    pUpdateMasterBackupConfig()
                  Else
                    .SysStatus.SysCtrlAttached = True
                  End If
                  If dd.ip IsNot Nothing Then
                    ' The dotted IP is converted to four bytes and written together with the
                    ' current mask, gateway and DNS. A part outside 0 to 255 makes CByte fail;
                    ' that assignment is then skipped and the byte stays 0.
                    Dim arrStr() As String = dd.ip.Split(CChar("."))
                    If arrStr.Length = 4 Then
                      Dim ipBytes(3) As Byte
                      ipBytes(0) = CByte(arrStr(0))
                      ipBytes(1) = CByte(arrStr(1))
                      ipBytes(2) = CByte(arrStr(2))
                      ipBytes(3) = CByte(arrStr(3))
                      _nx.DLLReference.foSetEthernetConfig(ipBytes, _nx.DLLReference.NeoConfig.ethConfig.mask, _nx.DLLReference.NeoConfig.ethConfig.gateway, _nx.DLLReference.NeoConfig.ethConfig.dns)
                    End If
                  End If
                  If dd.mac IsNot Nothing Then
                    ' The MAC is read as six hex pairs. For example, "00:1A:2B:3C:4D:5E" becomes
                    ' {&H00, &H1A, &H2B, &H3C, &H4D, &H5E}. Any other number of parts leaves the
                    ' MAC unset.
                    Dim arrStr() As String = dd.mac.Split(CChar(":"))
                    If arrStr.Length = 6 Then
                      Dim macBytes(5) As Byte
                      For i = 0 To 5
                        macBytes(i) = Convert.ToByte(arrStr(i), 16)
                      Next
                      _nx.DLLReference.foSetMac(macBytes)
                    End If
                  End If
                  ' ZALROVIO and VCC keys and IPs follow only a main master, not a backup.
                  If Not _nx.IsBackup Then
                    pUpdateZalrovioAndVCCDevicesParams()
                  End If
                  ' When the project is ONLINE, both the equipment object and its DLL connection
                  ' go online straight away.
                  If .WorkMode = Sys.WorkingMode.ONLINE Then
                    _nx.SetOnline()
                    _nx.DLLReference.pSetOnline()
                  End If
                  _nx = Nothing
                  '
                  pSys2GUIviews()
                  ' The views are refreshed, and event manager and zone lists are cleared, only
                  ' after the equipment and its key are in place.
                  frmMain.UpdateCurrentMainFormView()
                  frmMain.viewProps.pCurrentViewNeedDataRefresh()
                  appGUI.pClearEventManagerLists()
                  appGUI.pClearZoneList()
                  appModel.SetModifiedProject()
                Else
                  foShowOkDialog(My.Resources.StringResources.ErrorDireccionIPrepetida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                End If
              End If
            Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
              foShowOkDialog(My.Resources.StringResources.NMaxNEOMaster, STR_APP_NAME, clsFrmDialog.Image.Warning)
            Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
              foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
          End Select

        Case "neoextension", "neoextensionplus"
          ' Plus and non-plus extension models map to the same device model code; the plus flag is
          ' set separately from the type.
          Select Case dd.model
            Case STR_SYS_EXT_8120
              deviceModel = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8120
            Case STR_SYS_EXT_8250, STR_SYS_EXT_8250_PLUS
              deviceModel = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
            Case STR_SYS_EXT_4250, STR_SYS_EXT_4250_PLUS
              deviceModel = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250
            Case STR_SYS_EXT_4500, STR_SYS_EXT_4500_PLUS
              deviceModel = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500
            Case STR_SYS_EXT_4500_L, STR_SYS_EXT_4500_L_PLUS
              deviceModel = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L
            Case Else
              foShowOkDialog(My.Resources.StringResources.ErrorModeloDeEquipoDesconocido, STR_APP_NAME, clsFrmDialog.Image.Warning)
              check = False
          End Select
          If check Then
            ' An extension needs a main controller that is not the stand-alone model, and the IP
            ' and key checks run after the capacity check.
            Dim obtNx = .getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            If obtNx IsNot Nothing Then
              If obtNx.ModelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE Then
                foShowOkDialog(My.Resources.StringResources.ErrorNEOstandaloneExtensions, STR_APP_NAME, clsFrmDialog.Image.Warning)
              Else
                Select Case .IsPossibleAddEquipment(dd.type)
                  Case Sys.ADD_EQUIPMENT_RESULT.OK
                    If .fbFreeIP(dd.ip) Then
                      ' A key already used in the project ends this branch with no dialog. An
                      ' empty key is always accepted.
                      If .fbFreeKey(dd.key) Or dd.key = String.Empty Then
                        '
                        Dim maxDevicePar As MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250
                        ' When the project is OFFLINE, each extension output i is assigned zone
                        ' maxZone + i. For example, a master with 8 zones and an extension with 4
                        ' outputs gives zones 9 to 12.
                        Dim maxZone As UShort = obtNx.GetNumZones()
                        '
                        Dim baseIP As System.Net.IPAddress = Nothing

                        If Not System.Net.IPAddress.TryParse(dd.ip, baseIP) Then
                          foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                          ' Jumping to exit_ leaves the With block and still releases
                          ' mutEquipment.
                          GoTo exit_
                        End If

                        ' The SYSTEM_EXTENDER_8250 initial value is always replaced by the code
                        ' derived from the model string.
                        maxDevicePar = foGetNEOModelCodeFromNEOModelString(dd.model)

                        ' The extension is first registered in the main controller's flexnet
                        ' table. The project object is created only when the result's "state" is
                        ' OK; any other result goes to pShowErrorDialog.
                        Dim resD = obtNx.DLLReference.foSetAddFlexnetDevice(dd.ip, maxDevicePar)

                        If resD("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                          If dd.type = "neoextensionplus" Then
                            isPlus = True
                          End If
                          Dim nx = New NEOExtension(deviceModel, fsGetAppNameAndVersion(), isPlus)
                          nx.Name = .getOrdinalNameEquipment(fsGetScreenModelNamesFromInnerModelNames(dd.model), nx.id)
                          If cloudConnActive Then
                            Dim port As Integer = -1
                            If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(dd.ip, NEO_DLL_PORT_UDP, port) Then
                              L4ToGrpcBridge.AddUdpDataStream(dd.ip, NEO_DLL_PORT_UDP, port)
                            End If
                            nx.ECloudEnabled = True
                            nx.ECloudAddress = "127.0.0.1"
                            nx.ECloudPort = port
                          End If
                          nx.IP = dd.ip
                          nx.Description = dd.description
                          nx.Model = dd.model
                          If .WorkMode = Sys.WorkingMode.ONLINE Then
                            nx.SetOnline()
                            nx.DLLReference.pSetOnline()
                          Else
                            For i = 1 To nx.OutputCount
                              nx.DLLReference.foSetOvZoneAssignation(i, CUShort(maxZone + i))
                            Next
                          End If
                          .addEquipment(nx)

                          ' Extensions get no "REPLACEME" key: without a sighting key they keep
                          ' their generated key. Linked is set by looking the equipment up again,
                          ' because its key may just have changed.
                          If dd.key <> String.Empty Then
                            .replaceEquipmentKey(nx.Key, dd.key)
                          End If
                          .getEquipment(nx.Key).Linked = True

                          nx = Nothing

                          pSys2GUIviews()
                          frmMain.UpdateCurrentMainFormView()
                          frmMain.viewProps.pCurrentViewNeedDataRefresh()
                          appModel.SetModifiedProject()
                        Else
                          pShowErrorDialog(resD)
                        End If
                      End If
                    Else
                      foShowOkDialog(My.Resources.StringResources.ErrorDireccionIPrepetida, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    End If
                  Case Sys.ADD_EQUIPMENT_RESULT.MAX_DEVICES_REACHED
                    foShowOkDialog(My.Resources.StringResources.NMaxNEOExtension, STR_APP_NAME, clsFrmDialog.Image.Warning)
                  Case Sys.ADD_EQUIPMENT_RESULT.DEVICE_NOT_COMPATIBLE
                    foShowOkDialog(My.Resources.StringResources.ErrorPlusModeloEquipoNoCompatibleConControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
                End Select
              End If
            Else
              foShowOkDialog(My.Resources.StringResources.ErrorExtensionSinControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If
          End If

        ' ZALROVIO microphones are added only to the project master whose IP matches the one they were
        ' discovered through.
        Case "mpsmic", "mpsmicplus", "vapmic", "vapdemic"
          ' Microphones need a main controller whose IP equals the sighting's IP; otherwise a
          ' dialog explains why they were not added.
          Dim nxMas = .getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
          If nxMas IsNot Nothing Then
            If dd.ip = nxMas.IP Then
              Dim isFreeAddress As Boolean
              Dim devs() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO
              '
              If nxMas.IsNeoPlus Then
                ' The whole table is cloned entry by entry and the new device is placed in its
                ' address slot. The full table is then sent back, so the other entries are written
                ' unchanged.
                isFreeAddress = True
                ReDim devs(nxMas.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1)
                '
                For i = 0 To nxMas.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                  ' On plus masters the ZALROVIO table is indexed by address, so address n occupies
                  ' slot n-1 (address 3 -> devs(2)). The address must fall within the table
                  ' length.
                  If dd.ACSIdir = (i + 1) AndAlso nxMas.DLLReference.NeoConfig.zalrovio.devicesV2(i).installed Then
                    isFreeAddress = False
                  End If
                  devs(i) = nxMas.DLLReference.NeoConfig.zalrovio.devicesV2(i).Clone()
                Next
                '
                If isFreeAddress Then
                  ' The new entry starts with supervision on, zero volumes and priority, an empty
                  ' description, and empty button arrays, which are resized just below.
                  devs(dd.ACSIdir - 1) = New MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO With _
                  {
                      .supervision = True,
                      .btnAssignation = {},
                      .btnInGroupMode = {},
                      .volPA = 0,
                      .volVA = 0,
                      .customPrio = 0,
                      .description = String.Empty,
                      .addr = dd.ACSIdir,
                      .installed = True
                  }
                  ' Every new ZALROVIO entry gets 64 button group-mode slots (indexes 0..63).
                  ReDim devs(dd.ACSIdir - 1).btnInGroupMode(63)
                  ' The discovered type string decides the ZALROVIO device type. Only these four
                  ' types reach this branch.
                  Select Case dd.type
                    Case "mpsmic"
                      devs(dd.ACSIdir - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA
                    Case "mpsmicplus"
                      devs(dd.ACSIdir - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS
                    Case "vapmic"
                      devs(dd.ACSIdir - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_E
                    Case "vapdemic"
                      devs(dd.ACSIdir - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2
                  End Select
                  ' The current configured bus mode and discover flag are sent back as they are,
                  ' with a new default stACSINET_CONFIG.
                  hGui_Zalrovio2SetConfig(devs, nxMas.DLLReference.NeoConfig.zalrovio.busConfiguredMode, nxMas.DLLReference.NeoConfig.zalrovio.discoverEnabled, New MELDAREL.Device.NEO240EN.stACSINET_CONFIG())
                Else
                  foShowOkDialog(My.Resources.StringResources.ErrorACSIhayDireccionesRepetidas, STR_APP_NAME, clsFrmDialog.Image.Warning)
                End If
              Else
                ' On non-plus masters the table is a list matched by addr field. The first clash
                ' stops the copy, and the partly filled devs is then not sent.
                isFreeAddress = True
                ReDim devs(nxMas.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1)
                For i = 0 To nxMas.DLLReference.NeoConfig.zalrovio.devicesV2.Length - 1
                  If nxMas.DLLReference.NeoConfig.zalrovio.devicesV2(i).addr = dd.ACSIdir Then
                    isFreeAddress = False
                    Exit For
                  Else
                    devs(i) = nxMas.DLLReference.NeoConfig.zalrovio.devicesV2(i).Clone()
                  End If
                Next
                If isFreeAddress Then
                  ' Grows the array by one and appends the new device. For example, 3 existing
                  ' entries become 4, with the new device at index 3.
                  ReDim Preserve devs(devs.Length)
                  devs(devs.Length - 1) = New MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO With _
                  {
                      .supervision = True,
                      .btnAssignation = {},
                      .btnInGroupMode = {},
                      .volPA = 0,
                      .volVA = 0,
                      .customPrio = 0,
                      .description = String.Empty,
                      .addr = dd.ACSIdir,
                      .installed = True
                  }
                  ReDim devs(devs.Length - 1).btnInGroupMode(63)
                  Select Case dd.type
                    Case "mpsmic"
                      devs(devs.Length - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA
                    Case "mpsmicplus"
                      devs(devs.Length - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_PA_PLUS
                    Case "vapmic"
                      devs(devs.Length - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.MICROPHONE_E
                    Case "vapdemic"
                      devs(devs.Length - 1).type = MELDAREL.Device.NEO240EN.ZALROVIO_DEVICE_TYPES.NEO_VIRTUAL_C2
                  End Select
                  hGui_Zalrovio2SetConfig(devs, nxMas.DLLReference.NeoConfig.zalrovio.busConfiguredMode, nxMas.DLLReference.NeoConfig.zalrovio.discoverEnabled, New MELDAREL.Device.NEO240EN.stACSINET_CONFIG())
                Else
                  foShowOkDialog(My.Resources.StringResources.ErrorACSIhayDireccionesRepetidas, STR_APP_NAME, clsFrmDialog.Image.Warning)
                End If
              End If
            Else
              foShowOkDialog(My.Resources.StringResources.ErrorACSIip, STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If
          Else
            foShowOkDialog(My.Resources.StringResources.ErrorACSIsinControlador, STR_APP_NAME, clsFrmDialog.Image.Warning)
          End If

      End Select
    End With
exit_:
    ' Every path out of the With block, including GoTo exit_, passes through here, so mutEquipment
    ' is released once for the single WaitOne above.
    mutEquipment.ReleaseMutex()
  End Sub
  '
  Friend Sub hGui_ImportSystemFromDevice(ByVal dd As clsDiscover.sDISCOVERED_DEVICE)
    ' Aborts when fbCheckAudioFileTransfersAndCancelAction returns True. Only master sightings are
    ' imported, and only when a live connection exists for them in colOnlineNeoMasters.
    On Error Resume Next

    If fbCheckAudioFileTransfersAndCancelAction() Then Exit Sub

    Dim wt As Integer = 0
    Dim dres As System.Windows.Forms.DialogResult
    Dim isOnline As Boolean = False
    Dim isOndate As Boolean = False
    Dim neoMaster As MELDAREL.Device.NEO240EN = Nothing
    Dim neoMsPlus As Boolean = False
    Dim neoMsBackup As Boolean = False
    Dim neoMsBackupEnabled As Boolean = False
    Dim neoMsMainIP As String = String.Empty
    Dim neoMsBackupIP As String = String.Empty
    Dim dd_disc_list() As clsDiscover.sDISCOVERED_DEVICE = {}
    '
    If dd.type = "neomaster" OrElse dd.type = "neomasterplus" Then
      If dd.type = "neomasterplus" Then
        neoMsPlus = True
      End If
      If Sistema.EventEditActive Then
        ' Yes and No both leave event-edit mode, passing True or False to hGui_ExitEventsEditMode.
        ' Cancel aborts the import.
        dres = foShowYesNoCancelDialog(My.Resources.StringResources.AvisoModoEdicionEventosActivo, STR_APP_NAME, clsFrmDialog.Image.Warning)
        Select Case dres
          Case Windows.Forms.DialogResult.Yes
            hGui_ExitEventsEditMode(True)
          Case Windows.Forms.DialogResult.No
            hGui_ExitEventsEditMode(False)
          Case Else
            Exit Sub
        End Select
        pHideWaitDialog()
      End If

      Dim projectMaster As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

      If projectMaster IsNot Nothing Then
        ' Replacing an existing project master needs an explicit Yes; any other answer aborts.
        dres = foShowYesNoDialog(My.Resources.StringResources.ImportarSistema.ToUpper & " " & dd.ip & ControlChars.NewLine & My.Resources.StringResources.AvisoImportarSistema, STR_APP_NAME, clsFrmDialog.Image.Warning)
        If dres <> Windows.Forms.DialogResult.Yes Then
          Exit Sub
        End If
      End If
      '
      If colOnlineNeoMasters.ContainsKey(dd.ip) Then
        neoMaster = colOnlineNeoMasters.Item(dd.ip)
        ' Polls Connected once per second. After five tries the user is asked whether to retry:
        ' Yes resets the counter, and No sets isOnline, which ends the import. A master that
        ' connects within the first few seconds never sees the dialog.
        While Not neoMaster.Connected AndAlso Not isOnline
          If wt = 5 Then
            dres = frmDialog.ShowDialog(STR_APP_NAME, My.Resources.StringResources.ErrorControladorSistemaNoConexion + vbCrLf + My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question)
            If dres = Windows.Forms.DialogResult.Yes Then
              wt = 0
            Else
              isOnline = True
              Exit While
            End If
          End If
          wt += 1
          '
          System.Threading.Thread.Sleep(1000)
        End While
        '
        If isOnline Then
          Exit Sub
        End If
        '
        '
        wt = 0
        ' The same five-second retry loop as above, waiting for OnDate. Declining sets isOndate
        ' and aborts the import.
        While Not neoMaster.OnDate() AndAlso Not isOndate
          If wt = 5 Then
            dres = frmDialog.ShowDialog(STR_APP_NAME, My.Resources.StringResources.ErrorNoOnDate + vbCrLf + My.Resources.StringResources.PreguntaDeseaIntentarloDeNuevo, clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question)
            If dres = Windows.Forms.DialogResult.Yes Then
              wt = 0
            Else
              isOndate = True
              Exit While
            End If
          End If
          wt += 1
          '
          System.Threading.Thread.Sleep(1000)
        End While
        '
        If isOndate Then
          Exit Sub
        End If
        '
        If neoMsPlus Then
          If neoMaster.NeoConfig.deviceInfo.masterBkpConfig.enable Then
            neoMsBackupEnabled = True
          End If
          If neoMsBackupEnabled Then
            If neoMaster.NeoConfig.deviceInfo.masterBkpConfig.iAmBackup Then
              neoMsBackup = True
            End If
            neoMsMainIP = String.Join(".", neoMaster.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP)
            neoMsBackupIP = String.Join(".", neoMaster.NeoConfig.deviceInfo.masterBkpConfig.BackupMasterIP)
            ' Importing through the backup needs confirmation, and the dialog shows the main
            ' master's IP.
            If neoMsBackup Then
              dres = frmDialog.ShowDialog(STR_APP_NAME, String.Format(My.Resources.StringResources.AvisoImportarDesdeBackup, neoMsMainIP), clsFrmDialog.Type.YesNo, clsFrmDialog.Image.Question)
              If dres <> Windows.Forms.DialogResult.Yes Then
                Exit Sub
              End If
            End If
          End If
        End If

        'each time we want to import a master from the Online mode we need to unlink all equipment in the System
        If Sistema.WorkMode = Sys.WorkingMode.ONLINE Then
          ' In ONLINE mode all project equipment is unlinked before the master is replaced.
          hGui_ChangeSystemLinkState(False)
        End If

        If projectMaster IsNot Nothing Then
          ' The old project master is removed and disposed before the new one is added, so the new
          ' one does not collide with it.
          Sistema.removeEquipment(projectMaster.Key)
          projectMaster.Dispose()
          projectMaster = Nothing
          pSys2GUIviews()
        End If
        '
        If Not neoMsPlus OrElse (neoMsPlus And Not neoMsBackupEnabled) Then
          ' There are three cases. Without backup, only this master is added. From a backup, the
          ' main master is added first and then this one. From a main master, this one is added
          ' first and then the backup. The main controller always exists before the backup, and if
          ' it fails to appear the import stops.
          hGui_AddNewLiveEquipment(dd)

        ElseIf neoMsBackup Then
          dd_disc_list = getOnlineDevicesByIP(neoMsMainIP)
          hGui_AddNewEquipment("neomasterplus", neoMsMainIP, STR_SYS_CTRL_8060_PLUS, True)
          If Not Sistema.SysStatus.SysCtrlDefined Then Exit Sub
          hGui_AddNewLiveEquipment(dd)

        Else
          dd_disc_list = getOnlineDevicesByIP(neoMsBackupIP)
          hGui_AddNewLiveEquipment(dd)

          If Not Sistema.SysStatus.SysCtrlDefined Then Exit Sub

          hGui_AddNewEquipment("neomasterplus", neoMsBackupIP, STR_SYS_CTRL_8060_PLUS, True)

        End If
        '
        If Not Sistema.SysStatus.SysCtrlDefined Then Exit Sub
        ' After an OFFLINE import the system link state is set to unlinked.
        If Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
          hGui_ChangeSystemLinkState(False)
        End If
      End If
    End If
  End Sub
  '
  Friend Function getOnlineDevicesByIP(ByVal ipAddr As String) As clsDiscover.sDISCOVERED_DEVICE()
    ' This is a linear scan returning every non-ZALROVIO sighting at this IP. The result grows by one
    ' element per match and is empty when none match.
    Dim auxDev As clsDiscover.sDISCOVERED_DEVICE
    Dim discoveredDevice() As clsDiscover.sDISCOVERED_DEVICE = {}
    '
    mutOnlineDevices.WaitOne()
    ' This wait has no timeout, unlike the 10 ms waits in hDiscover_AddDiscovered, so it blocks
    ' until the store is free. Finally releases the mutex even if the loop throws.
    Try
      For Each dev As clsDiscover.sDISCOVERED_DEVICE In colOnlineDevices
        auxDev = dev
        If auxDev.ip = ipAddr And Not auxDev.isZALROVIO Then
          ReDim Preserve discoveredDevice(discoveredDevice.Length)
          discoveredDevice(discoveredDevice.Length - 1) = auxDev
        End If
      Next
    Finally
      mutOnlineDevices.ReleaseMutex()
    End Try
    getOnlineDevicesByIP = discoveredDevice
    '
  End Function
  '
  Friend Sub hGui_AssignLiveEquipment(ByVal discDev As clsDiscover.sDISCOVERED_DEVICE, ByVal projectDeviceKey As String)
    ' Links a project entry to a live sighting by moving the sighting's key onto that entry. A
    ' sighting without a key cannot be assigned.
    On Error Resume Next
    '
    Dim res As System.Windows.Forms.DialogResult
    Dim eq As IEquipment
    Dim check As Boolean = True
    Dim savedKey As String = String.Empty
    '
    If discDev.key = String.Empty Then
      GoTo exit_
    End If
    '
    savedKey = discDev.key
    '
    If Sistema.WorkMode = Sys.WorkingMode.ONLINE AndAlso Sistema.MasterBackupEnabled AndAlso discDev.type = "neomasterplus" Then
      ' While the project is ONLINE with master backup enabled, plus masters can only be assigned
      ' offline.
      foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, STR_APP_NAME, clsFrmDialog.Image.Warning)
      GoTo exit_
    End If
    '
    Select Case discDev.type
      ' A microphone can only be assigned to a project entry with the same ZALROVIO address.
      Case "mpsmic"
        ' The project microphone's Address and the sighting's ACSIdir are compared as strings, so
        ' the address must match exactly.
        If (CType(Sistema.getEquipment(projectDeviceKey), MPS).Address) <> discDev.ACSIdir.ToString Then
          foShowOkDialog(My.Resources.StringResources.ErrorDireccionACSIdistinta, STR_APP_NAME, clsFrmDialog.Image.Warning)
          GoTo exit_
        End If
      Case "vapmic"
        If (CType(Sistema.getEquipment(projectDeviceKey), FPMic).Address) <> discDev.ACSIdir.ToString Then
          foShowOkDialog(My.Resources.StringResources.ErrorDireccionACSIdistinta, STR_APP_NAME, clsFrmDialog.Image.Warning)
          GoTo exit_
        End If
    End Select
    '
    res = foShowYesNoDialog(My.Resources.StringResources.AvisoConexionDispositivo, STR_APP_NAME, clsFrmDialog.Image.Warning)
    If res = Windows.Forms.DialogResult.Yes Then
      ' eq is any project equipment that already holds the discovered key. It may be the target
      ' entry itself.
      eq = Sistema.getEquipment(discDev.key)
      Select Case discDev.type
        Case "neomaster", "neomasterplus", "neoextension", "neoextensionplus"
          Dim projectDev As Object = Sistema.getEquipment(projectDeviceKey)
          If projectDev Is Nothing Then GoTo exit_
          ' The sighting's IP must be free in the project, unless the target entry already uses
          ' that IP.
          If Not Sistema.fbFreeIP(discDev.ip) AndAlso discDev.ip <> projectDev.ip Then
            foShowOkDialog(My.Resources.StringResources.ErrorDireccionIPrepetida, STR_APP_NAME, clsFrmDialog.Image.Warning)
            check = False
            GoTo exit_
          End If
          '
          Dim isMainNEO As Boolean = False
          Dim oldIpAddr As String = String.Empty
          Dim isNEObackup As Boolean = False
          '
          Select Case discDev.type
            Case "neomaster", "neomasterplus"
              projectDev = CType(Sistema.getEquipment(projectDeviceKey), NEO)
              If CType(projectDev, NEO).Key = projectDeviceKey Then
                isMainNEO = True
              End If
              '
              isNEObackup = CType(projectDev, NEO).IsBackup()
              '
            Case Else
              projectDev = CType(Sistema.getEquipment(projectDeviceKey), NEOExtension)

          End Select

          ' Another entry holding this key gets a new generated key and is unlinked, so one key
          ' never names two pieces of equipment.
          If eq IsNot Nothing AndAlso Not eq.Equals(projectDev) Then
            Sistema.replaceEquipmentKey(eq.Key, GenerateKey())
            eq.Linked = False
          End If
          Sistema.replaceEquipmentKey(projectDeviceKey, discDev.key)

          Sistema.getEquipment(discDev.key).Linked = True
          '
          Dim _sysWorkingMode = Sistema.WorkMode

          ' An ONLINE project is switched offline while keys, IPs and streams change, and is
          ' switched back at the end.
          If _sysWorkingMode = Sys.WorkingMode.ONLINE Then
            pSetSystemWorkingMode(False, False)
          End If

          ' The sighting is reloaded by MAC to get the latest stored record. If no record exists,
          ' Collection.Item fails, the statement is skipped, and the argument copy is used.
          discDev = colOnlineDevices.Item(discDev.mac)

          ' The project's IP registry moves from the entry's old IP to the sighting's IP, and the
          ' old IP is kept for the flexnet table update below.
          oldIpAddr = projectDev.IP
          Sistema.removeEquipmentIP(projectDev.IP)

          Sistema.addEquipmentIP(discDev.ip)



          If isMainNEO Then
            appGUI.pClearEventManagerLists()
            appGUI.pClearZoneList()
          End If

          ' On the bridge path the entry is pointed at the new loopback stream. The old IP's
          ' stream is removed only when no project equipment still uses that IP.
          If cloudConnActive Then
            Dim port As Integer = -1
            If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(discDev.ip, NEO_DLL_PORT_UDP, port) Then
              L4ToGrpcBridge.AddUdpDataStream(discDev.ip, NEO_DLL_PORT_UDP, port)
            End If
            projectDev.ECloudEnabled = True
            projectDev.ECloudAddress = "127.0.0.1"
            projectDev.ECloudPort = port
            If Sistema.fbFreeIP(oldIpAddr) Then
              '
              L4ToGrpcBridge.RemoveUdpDataStream(oldIpAddr, NEO_DLL_PORT_UDP, False)
            End If
          End If


          projectDev.IP = discDev.ip
          projectDev.Gateway = String.Empty

          projectDev.Model = discDev.model
          projectDev.Description = discDev.description
          projectDev.Name = Sistema.getOrdinalNameEquipment(fsGetScreenModelNamesFromInnerModelNames(discDev.model), projectDev.Id)
          ' The MAC and serial are written only while the DLL is not online. Example on a
          ' little-endian host: "00:1A:2B:3C:4D:5E" parses to &H001A2B3C4D5E, GetBytes gives
          ' {5E,4D,3C,2B,1A,00,00,00}, Take(6) drops the upper bytes, and Reverse gives
          ' {00,1A,2B,3C,4D,5E}.
          If Not projectDev.DLLReference.Online Then
            projectDev.DLLReference.foSetMac(BitConverter.GetBytes(Long.Parse(discDev.mac.Replace(":", "").ToLower(), Globalization.NumberStyles.HexNumber)).Take(6).ToArray().Reverse().ToArray())
            If discDev.serial IsNot Nothing Then
              '31-01-20  From this moment Flexnet System (NeoMaster & NeoExtension) will have a Serial Number as swVersion -> fw NeoMaster_vX.X.X
              projectDev.DLLReference.foSetSerialNumber(discDev.serial)
            Else
              ' Just in case that we have a modified username.conf file to get earlier than v7.1.0 version
              ' set the empty SerialNumber
              projectDev.DLLReference.foSetSerialNumber(String.Empty)
            End If

          End If

          ' Attached flags are set only for the main NEO path, and the backup configuration is
          ' refreshed when master backup is enabled.
          If isMainNEO Then
            If isNEObackup Then
              Sistema.SysStatus.SysCtrlBackupAttached = True
            Else
              Sistema.SysStatus.SysCtrlAttached = True
            End If
            If Sistema.MasterBackupEnabled = True Then
              pUpdateMasterBackupConfig()
            End If
          End If
          '

          If discDev.type = "neoextension" OrElse discDev.type = "neoextensionplus" Then
            'Associate slave's ip address with master's slaves table
            projectDev = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
            ' Every flexnet slave entry in the main controller whose dotted IP equals the old
            ' address is rewritten byte by byte to the sighting's IP.
            Dim nxConfig As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG = CType(projectDev, NEO).DLLReference.NeoConfig
            For i As Integer = 0 To nxConfig.flexnetSlaves.Length - 1
              If String.Join(".", nxConfig.flexnetSlaves(i).IP) = oldIpAddr Then
                Dim IP_DevSplt() As String = Split(discDev.ip, ".", , CompareMethod.Binary)
                nxConfig.flexnetSlaves(i).IP(0) = CType(IP_DevSplt(0), Byte)
                nxConfig.flexnetSlaves(i).IP(1) = CType(IP_DevSplt(1), Byte)
                nxConfig.flexnetSlaves(i).IP(2) = CType(IP_DevSplt(2), Byte)
                nxConfig.flexnetSlaves(i).IP(3) = CType(IP_DevSplt(3), Byte)
              End If
            Next
            nxConfig = Nothing

          End If

          If _sysWorkingMode = Sys.WorkingMode.ONLINE Then

            pSetSystemWorkingMode(True, False)
          End If
          '
          frmMain.UpdateCurrentMainFormView()

          frmMain.viewProps.pCurrentViewNeedDataRefresh()

          ' ZALROVIO and VCC items are re-keyed to follow the main master after every controller
          ' or extension assignment.
          pUpdateZalrovioAndVCCDevicesParams()

        ' For microphones the key moves as well, the address is copied from the sighting, and the
        ' master's ZALROVIO table entry and the PAVA view are renamed to the new key.
        Case "mpsmic"
          If eq IsNot Nothing Then Sistema.replaceEquipmentKey(eq.Key, GenerateKey())
          Sistema.replaceEquipmentKey(projectDeviceKey, discDev.key)
          Sistema.getEquipment(discDev.key).Linked = True
          CType(Sistema.getEquipment(discDev.key), MPS).Address = discDev.ACSIdir
          Dim nx_Mas As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

          If nx_Mas IsNot Nothing Then
            nx_Mas.ReplaceACSIdeviceKey(projectDeviceKey, discDev.key)
            frmMain.viewPAVA.pChangeKey(projectDeviceKey, discDev.key)

          End If

        Case "vapmic"
          If eq IsNot Nothing Then Sistema.replaceEquipmentKey(eq.Key, GenerateKey())
          Sistema.replaceEquipmentKey(projectDeviceKey, discDev.key)
          Sistema.getEquipment(discDev.key).Linked = True
          CType(Sistema.getEquipment(discDev.key), FPMic).Address = discDev.ACSIdir
          Dim nx_Mas As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

          If nx_Mas IsNot Nothing Then
            nx_Mas.ReplaceACSIdeviceKey(projectDeviceKey, discDev.key)
            frmMain.viewPAVA.pChangeKey(projectDeviceKey, discDev.key)

          End If

        Case Else
          ' Any other type skips the key update in the GUI and the project-modified step.
          check = False
      End Select
      '
      If check Then
        ' savedKey is the key from the argument, taken before discDev was reloaded from
        ' colOnlineDevices.
        appGUI.pEquipment_ChangeKey(projectDeviceKey, savedKey)
        appModel.SetModifiedProject()
        If frmDiscover.fbVisible() Then
          frmDiscover.pUpdateProjectDevices()
        End If
        frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
      End If

    End If
    ''
exit_:
    Exit Sub
  End Sub
  '
  Friend Sub hGui_UnassignLiveEquipment(ByVal projectDeviceKey As String)
    ' Only masters can be unassigned. The entry gets a new generated key, is unlinked, and its
    ' attached flag is cleared according to its backup role. Any other type does nothing.
    On Error Resume Next
    Dim classNameId As String = Sistema.getEquipment(projectDeviceKey).Type
    Dim newkey As String = String.Empty
    If classNameId = "neomaster" OrElse classNameId = "neomasterplus" Then
      If Sistema.WorkMode = Sys.WorkingMode.ONLINE AndAlso Sistema.MasterBackupEnabled AndAlso classNameId = "neomasterplus" Then
        foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, STR_APP_NAME, clsFrmDialog.Image.Warning)
      Else
        '
        appGUI.pClearEventManagerLists()
        appGUI.pClearZoneList()
        If Sistema.WorkMode = Sys.WorkingMode.ONLINE Then
          ' In ONLINE mode the system is switched offline before the key changes.
          pSetSystemWorkingMode(False, False, True)
        End If
        newkey = GenerateKey()
        Sistema.replaceEquipmentKey(projectDeviceKey, newkey)
        Sistema.getEquipment(newkey).Linked = False
        appGUI.pDevice_ChangeKey(projectDeviceKey, newkey)
        appModel.SetModifiedProject()
        If frmDiscover.fbVisible() Then
          frmDiscover.pUpdateProjectDevices()
        End If
        If CType(Sistema.getEquipment(newkey), NEO).IsBackup Then
          Sistema.SysStatus.SysCtrlBackupAttached = False
        Else
          Sistema.SysStatus.SysCtrlAttached = False
        End If
      End If
    End If
    '
  End Sub
  '
  Friend Sub hGui_IdentifyDevice(ByVal deviceMAC As String, ByVal deviceIP As String)
    Dim ipAndZalrovioAddr() As String = deviceIP.Split("@")
    If ipAndZalrovioAddr.Length = 2 Then
      If colOnlineNeoMasters.Keys.Contains(ipAndZalrovioAddr(0)) Then
        colOnlineNeoMasters.Item(ipAndZalrovioAddr(0)).foSetZalrovioIdentifyDevice(CByte(ipAndZalrovioAddr(1)))
      End If
    Else
      mainIdentifyDevice(deviceMAC, deviceIP)
    End If
  End Sub
  '
  Friend Sub hGui_ChangeDeviceIP(ByVal deviceMAC As String, ByVal deviceIP As String, ByVal newIP As String)
    Dim res As System.Windows.Forms.DialogResult
    ' The dialog shows the current and the new IP, and only Yes sends the change.
    res = foShowYesNoDialog(String.Format(My.Resources.StringResources.AvisoDiscoverCambiarIP, deviceIP, newIP), STR_APP_NAME, clsFrmDialog.Image.Warning)
    If res = Windows.Forms.DialogResult.Yes Then
      mainChangeDeviceIP(deviceMAC, deviceIP, newIP)
    End If
  End Sub
  '
  Friend Sub hGui_DiscoverFactoryReset(ByVal deviceMAC As String, ByVal deviceIP As String)
    Dim res As System.Windows.Forms.DialogResult
    res = foShowYesNoDialog(My.Resources.StringResources.AvisoConfiguracionDeFabrica, STR_APP_NAME, clsFrmDialog.Image.Warning)
    If res = Windows.Forms.DialogResult.Yes Then
      mainDiscoverFactoryReset(deviceMAC, deviceIP)
    End If
  End Sub
  '
#End Region
  '
#Region "Grp Functions"
  '
  Friend Sub hGui_UnlinkExtension(ByVal deviceIP As String)
    ' Opens a temporary connection to the extension and waits up to 5 s for Connected and then up
    ' to 5 s for OnDate before sending the unlink. A timeout produces a result whose state is
    ' NEO_TCP_NODATA.
    On Error Resume Next
    '
    Dim nx As MELDAREL.Device.NEO240EN
    Dim retD As Collection
    Dim wt As Integer = 0
    Dim outTime As Boolean = False
    nx = New MELDAREL.Device.NEO240EN()

    If cloudConnActive Then
      Dim port As Integer = -1
      If Not L4ToGrpcBridge.GetUdpDataStreamLocalPort(deviceIP, NEO_DLL_PORT_UDP, port) Then
        L4ToGrpcBridge.AddUdpDataStream(deviceIP, NEO_DLL_PORT_UDP, port)
      End If
      retD = nx.foConnect("127.0.0.1", port, False, fsGetAppNameAndVersion())
    Else
      retD = nx.foConnect(deviceIP, NEO_DLL_PORT_UDP, False, fsGetAppNameAndVersion())
    End If

    If retD("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
      ' wt counts one-second sleeps. Reaching 5 sets outTime, and the later OnDate wait and the
      ' unlink are then skipped.
      While Not nx.Connected And wt < 5
        System.Threading.Thread.Sleep(1000)
        wt += 1
        If wt = 5 Then
          outTime = True
        End If
      End While
      '
      nx.pSetOnline()
      wt = 0
      ' This wait is skipped entirely when the connection wait has already timed out.
      While Not outTime And Not nx.OnDate() And wt < 5
        System.Threading.Thread.Sleep(1000)
        wt += 1
        If wt = 5 Then
          outTime = True
        End If
      End While
      '
      If Not outTime Then
        retD = nx.foSetUnlinkNeoExtension()
      End If
    End If

    If outTime Then
      retD = New Collection
      retD.Add(MELDAREL.Device.NEO240EN.NEO_RESULT.NEO_TCP_NODATA, "state")
    End If

    ' A one-second pause runs before the temporary connection is closed.
    Threading.Thread.Sleep(1000)
    '
    nx.pClose()
    '
    If Not appModel.fbIsProjectOpen() OrElse (appModel.fbIsProjectOpen() AndAlso Sistema.fbFreeIP(deviceIP)) Then
      ' The extension's stream is removed when no project is open, or when the open project no
      ' longer uses this IP.
      L4ToGrpcBridge.RemoveUdpDataStream(deviceIP, NEO_DLL_PORT_UDP, False)
    End If

    ' Both the unlink result and a timeout result reach the dialog, which receives the collection
    ' as it is.
    pShowErrorDialog(retD)
    '
  End Sub
  '
#End Region
  '
#Region "Private Helper Functions"
  '
  Friend Sub pUpdateZalrovioAndVCCDevicesParams()
    ' Every ZALROVIO key is rebuilt as "<master key>-<address>", the address being the text after the
    ' last dash. With master key "K" and ZALROVIO key "X-5", the new key is "K-5" at address 5. ZALROVIO
    ' and VCC items take the master's IP.
    On Error Resume Next
    ' Without a main controller nothing changes.
    Dim nxMas As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
    Dim strIndex As String = String.Empty
    Dim strKey As String = String.Empty

    '
    If nxMas IsNot Nothing Then
      For Each eq As IEquipment In Sistema.Equipment
        ' Nothing entries in Sistema.Equipment are skipped.
        If eq Is Nothing Then
          Continue For
        End If
        If eq.IsZALROVIO Then
          ' The address is the text after the last dash of the current key, so a key without a
          ' dash uses the whole key as its address.
          strIndex = eq.Key.Substring(eq.Key.LastIndexOf("-") + 1)
          strKey = (nxMas.Key + "-") + strIndex
          Sistema.Equipment(eq.Key).ip = nxMas.IP
          ' The master gains a ZALROVIO entry at this address under the new key when none exists.
          ' Otherwise its entry is renamed from the old key, and the renaming happens before
          ' Sistema itself is re-keyed.
          If nxMas.GetZALROVIOKeyByAddress(CByte(strIndex)) = Nothing Then
            nxMas.AddACSIdevice(strKey, CByte(strIndex))
          Else
            nxMas.ReplaceACSIdeviceKey(eq.Key, strKey)
          End If
          Sistema.replaceEquipmentKey(eq.Key, strKey)
        Else
          ' VCC items are matched by exact type, so types derived from VCC do not take the
          ' master's IP.
          If eq.GetType() Is GetType(VCC) Then
            Sistema.Equipment(eq.Key).ip = nxMas.IP
          End If
        End If
      Next
    End If
  End Sub



  Friend Function fbCustomIpCheck(ip As String) As Boolean
    If ip = "255.255.255.255" Then
      fbCustomIpCheck = False

    ElseIf ip = "0.0.0.0" Then
      fbCustomIpCheck = False

    ElseIf ip.Split("."c).Length <> 4 Then
      fbCustomIpCheck = False

    Else
      Dim baseIP As System.Net.IPAddress = Nothing

      If Not System.Net.IPAddress.TryParse(ip, baseIP) Then
        fbCustomIpCheck = False
      Else
        fbCustomIpCheck = True
      End If
    End If

  End Function
#End Region
  '
End Module

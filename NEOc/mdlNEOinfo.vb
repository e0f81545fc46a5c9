' Drives the information view of the NEO controllers and extensions, and the changes a user makes
' from it: renaming a device's place, unlinking or removing Flexnet extensions, launching Flexnet
' discovery and removing the main or backup controller. Each handler reads the equipment from
' General.Sistema, acts through the device's DLLReference, then updates the system model and asks
' viewNeoInfo for a data refresh. hAPI_NeoInfoDataRetrieval rebuilds the view's rows only when the
' view reports that a refresh is needed, and hands it the set of Ids it added. The routines share
' General.Sistema, the viewNeoInfo view, the cloudConnActive flag with its L4ToGrpcBridge UDP
' streams, the neoUpdateOther flag and the mutProcessingOther mutex. Every stream call here uses
' port 60000, so a lookup and a removal address the same stream.
Imports System.IO
Imports System.Reflection
Imports L4ToGrpcClient
Imports log4net


Module mdlNEOinfo

    ''' <summary>
    ''' Sends a new place text to the controller or extension whose equipment key is given, then
    ''' refreshes the view and reports the device result. An empty or Nothing key, or equipment of
    ''' any other type, leaves neo_dev as Nothing and nothing is sent.
    ''' </summary>
    Friend Sub hGui_NeoInfoEditPlace(ByVal key As String, ByVal place As String)
        Dim eq As IEquipment = Nothing
        Dim neo_dev As MELDAREL.Device.NEO240EN = Nothing

        'Verificar que el equipo especificado existe
        If Not IsNothing(key) AndAlso Not key = String.Empty Then
            ' The type is tested exactly, so only NEO and NEOExtension objects supply a device
            ' reference here.
            eq = General.Sistema.getEquipment(key)
            If eq.GetType = GetType(NEO) Then
                neo_dev = CType(eq, NEO).DLLReference
            ElseIf eq.GetType = GetType(NEOExtension) Then
                neo_dev = CType(eq, NEOExtension).DLLReference
            End If
        End If

        If Not neo_dev Is Nothing Then
            ' The text is validated before it is cut, so the 30-character limit applies to the
            ' validated string. For example, a 35-character result keeps only its first 30
            ' characters.
            place = fsValidateStringForNEO(place)
            If place.Length > 30 Then
                place = place.Substring(0, 30)
            End If

            Dim res As Collection
            ' The False argument is passed through as-is. The returned Collection carries at least
            ' a "state" entry, which is compared with NEO_RESULT.OK below.
            res = neo_dev.foSetPlace(place, False)

            'Refrescar la vista
            If res("state") <> MELDAREL.Device.NEO240EN.NEO_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                ' The view is refreshed when the device rejects the change, or when working
                ' offline, so that the list shows the stored value again.
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
            End If

            ' The result goes to pShowErrorDialog in every case, including success.
            pShowErrorDialog(res, "")
        End If
    End Sub

    Friend Sub hGui_NeoInfoStartRefresh(ByVal waitTxt As String)
        ' The wait dialog shown here stays up until hAPI_NeoInfoDataRetrieval hides it at its exit
        ' label.
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOInfoDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoInfoStopRefresh()
        ' Stopping the timer ends the periodic retrieval. The view keeps the last rows it
        ' received.
        tmrNEOInfoDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Unlinks the given Flexnet extensions from the active controller and, on success, drops them
    ''' from the model and from cloud monitoring. The ids arrive as strings and are converted to
    ''' bytes.
    ''' </summary>
    Friend Sub hGui_RemoveNEOextensions(ByVal flexnetIds As String())
        ' With Resume Next, a failing statement is skipped and the next one runs. For example, an
        ' id above 255 fails in CByte and leaves that slot at 0.
        On Error Resume Next

        Dim res As Collection
        Dim neoMaster As NEO = Nothing
        Dim neo_dev As MELDAREL.Device.NEO240EN = Nothing
        ' The array is sized to match the input. An empty input gives a zero-length array.
        Dim ids(flexnetIds.Length - 1) As Byte

        neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        If neoMaster Is Nothing Then Exit Sub
        neo_dev = neoMaster.DLLReference
        If neo_dev Is Nothing Then Exit Sub

        ' Only ids is sorted below, so flexnetIds keeps its original order for the cloud loop.
        For i As Integer = 0 To flexnetIds.Length - 1
            ids(i) = CByte(flexnetIds(i))
        Next
        Array.Sort(ids)

        ' The unlink-all command is chosen only when more than one id is given and the count
        ' equals the controller's slave list length. For example, 3 ids with 3 slaves unlinks all,
        ' while 1 id with 1 slave goes through the single path.
        If flexnetIds.Length > 1 And flexnetIds.Length = neo_dev.NeoConfig.flexnetSlaves.Length Then
            'Todos
            res = neo_dev.foSetUnlinkAllFlexnetDevices()
        Else
            'Uno
            res = neo_dev.foSetUnlinkFlexnetDevice(ids)
        End If

        ' A Nothing result counts as a failure, so the model and cloud streams stay untouched.
        If Not res Is Nothing AndAlso res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
            'Dejar de monitorizar la extensión por la nube
            If cloudConnActive Then
                ' The extension IPs are read here, before removeEquipmentByFlexnetId, while that
                ' equipment is still listed in the system.
                For Each id As String In flexnetIds
                    Dim ext = General.Sistema.getEquipmentNEOextensionByFlexnetId(CByte(id))
                    If Not ext Is Nothing Then
                        Dim ip As String = ext.IP
                        L4ToGrpcBridge.RemoveUdpDataStream(ip, 60000, False)
                    End If
                Next
            End If

            ' Model views are resynchronised only after the equipment has been removed.
            General.Sistema.removeEquipmentByFlexnetId(ids)
            pSys2GUIviews()

            'Refrescar la vista
            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
            ' The list is cleared first, so removed extensions cannot linger among the rebuilt
            ' rows.
            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
        End If

        'Verificar resultado para saber si todo ha ido bien
        pShowErrorDialog(res, "")
    End Sub

    ''' <summary>
    ''' Runs only online. It asks each listed extension that is connected to unlink itself, unless
    ''' its reported master is the active controller.
    ''' </summary>
    Friend Sub hGui_UnlinkNEOextensions(ByVal flexnetIds As String())
        On Error Resume Next

        Dim neoext As NEOExtension = Nothing
        Dim neoctrl As NEO = Nothing

        If General.Sistema.WorkMode <> Sys.WorkingMode.Online Then Exit Sub

        neoctrl = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        ' An id with no matching extension is skipped silently.
        For i As Integer = 0 To flexnetIds.Length - 1
            neoext = General.Sistema.getEquipmentNEOextensionByFlexnetId(CByte(flexnetIds(i)))
            If Not neoext Is Nothing Then
                If neoext.DLLReference.Connected Then
                    'Sólo desligar extensiones si su control master NO es el equipo MASTER seleccionado
                    If Not String.Join(".", neoext.DLLReference.NeoConfig.flexnetSlaveConfig.masterIP) = neoctrl.IP Then
                        neoext.DLLReference.foSetUnlinkNeoExtension()
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Starts Flexnet discovery on the active controller, either across an IP range or without one.
    ''' </summary>
    Friend Sub hGui_LaunchFlexnetDiscover(ByVal startIP As String, ByVal endIP As String)
        On Error Resume Next

        Dim res As Collection
        Dim neoMaster As NEO = Nothing
        Dim neo_dev As MELDAREL.Device.NEO240EN = Nothing

        neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        If neoMaster Is Nothing Then Exit Sub
        neo_dev = neoMaster.DLLReference
        If neo_dev Is Nothing Then Exit Sub

        ' If either bound is empty, the call without a range is used and the other bound is
        ' ignored.
        If startIP = String.Empty Or endIP = String.Empty Then
            res = neo_dev.foSetLaunchFlexnetDiscover()
        Else
            res = neo_dev.foSetLaunchFlexnetDiscover(startIP, endIP)
        End If

        ' The views are refreshed only on an OK state. Any result is still passed to the error
        ' dialog.
        If res("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
            'Refrescar la vista
            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
            pSys2GUIviews()
        End If

        pShowErrorDialog(res, "")
    End Sub

    ''' <summary>
    ''' Removes the main or backup controller that has the given key, after the user confirms. Any
    ''' other key does nothing.
    ''' </summary>
    Friend Sub hGui_RemoveNEOmaster(ByVal key As String)
        Dim ctrl As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)

        If Not ctrl Is Nothing AndAlso ctrl.Key = key Then
            'El equipo a borrar es el master
            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEliminarControladorDelSistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                ' Edit mode is left and the working mode is reset before the equipment disappears
                ' from General.Sistema.
                hGui_ExitEventsEditMode(False)
                pSetSystemWorkingMode(False, False, True)

                'Borrar info de Flexnet
                General.Sistema.SysStatus.SysCtrlAttached = False
                ' SysCtrlAttached is cleared before the removal, so the status no longer claims an
                ' attached controller.
                General.Sistema.removeEquipment(ctrl.Key)

                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                ' Marks the project as modified, so that the removal counts as an unsaved change.
                appModel.SetModifiedProject()
                pSys2GUIviews()
                clsNEOcGUI.frmMain.UpdateCurrentMainFormView()

                If cloudConnActive Then
                    'Si corresponde a un nodo master UDP stream se ha ido en el último broadcast
                    Dim ip = ctrl.IP
                    ' The controller's stream is removed only when its IP is absent from
                    ' colOnlineNeoMasters. A master still present there keeps its stream.
                    If Not colOnlineNeoMasters.ContainsKey(ip) Then
                        L4ToGrpcBridge.RemoveUdpDataStream(ip, 60000, False)
                    End If

                    'Dejar de monitorizar las extensiones por la nube
                    For Each eq In General.Sistema.Equipment
                        ' Streams are dropped for both extension type strings, whether or not the
                        ' extensions belong to this controller.
                        If eq.Type = "neoextension" OrElse eq.Type = "neoextensionplus" Then
                            ip = CType(eq, NEOExtension).IP
                            L4ToGrpcBridge.RemoveUdpDataStream(ip, 60000, False)
                        End If
                    Next
                End If
            End If
        Else
            'Revisar si es el backup
            ctrl = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)
            ' The backup is matched by key in the same way as the main controller.
            If Not ctrl Is Nothing AndAlso ctrl.Key = key Then
                ' A backup can only be removed outside online mode. Online, a warning is shown and
                ' nothing changes.
                If General.Sistema.WorkMode <> Sys.WorkingMode.Online Then
                    'Borrar backup
                    If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEliminarControladorBackupDelSistema, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = DialogResult.Yes Then
                        'Borrar info de Flexnet
                        General.Sistema.SysStatus.SysCtrlBackupAttached = False
                        General.Sistema.removeEquipment(ctrl.Key)

                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                        appModel.SetModifiedProject()
                        pSys2GUIviews()
                        ' After this, pUpdateMasterBackupConfig updates the master and backup
                        ' settings now that the backup is gone, and the cloud cleanup then mirrors
                        ' the main-controller branch.
                        clsNEOcGUI.frmMain.UpdateCurrentMainFormView()

                        'Revisar si el equipo es backup y deshabilitar el esquema
                        pUpdateMasterBackupConfig()

                        If cloudConnActive Then
                            'Si corresponde a un nodo master UDP stream se ha ido en el último broadcast
                            Dim ipCtrl = ctrl.IP
                            If Not colOnlineNeoMasters.ContainsKey(ipCtrl) Then
                                L4ToGrpcBridge.RemoveUdpDataStream(ipCtrl, 60000, False)
                            End If

                            'Dejar de monitorizar las extensiones por la nube
                            For Each eq In General.Sistema.Equipment
                                If eq.Type = "neoextension" OrElse eq.Type = "neoextensionplus" Then
                                    ipCtrl = CType(eq, NEOExtension).IP
                                    L4ToGrpcBridge.RemoveUdpDataStream(ipCtrl, 60000, False)
                                End If
                            Next
                        End If
                    End If
                Else
                    'No se puede configurar el equipo backup en modo online. En este caso es no hace nada
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the information view from the equipment in General.Sistema. When the active controller
    ''' cannot be reached, it shows a single fallback row instead.
    ''' </summary>
    Friend Sub hAPI_NeoInfoDataRetrieval()
        ' Every exit after the mutex has been taken goes through the bye label, which releases it.
        ' If WaitOne fails within 100 ms, the routine returns before the label, so it never
        ' releases a mutex it does not hold.
        On Error GoTo bye

        'mutex check
        If Not mutProcessingOther.WaitOne(100) Then
            'el Mutex no está libre, no continuar
            Exit Sub
        End If

        'Verificar la conexión con el equipo
        If fcCheckNeoMasterAvailable()("state") <> API_RESULT.OK Then
            'No hay conexión con el equipo
            Dim master As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
            ' When the controller cannot be reached, one row is built from the stored model alone.
            ' Device-read fields stay empty and the outputs column is the fixed text "1-8 (8)".
            If Not master Is Nothing Then
                Dim colMaster As New Collection
                With master
                    ' localPort is filled through its ByRef argument.
                    Dim localPort As Integer
                    ' localPort stays 0 when the cloud link is off, so the port column shows "0".
                    If cloudConnActive Then L4ToGrpcBridge.GetUdpDataStreamLocalPort(.IP, 60000, localPort)

                    ' Ids are padded to four digits, so Id 7 shows as "0007".
                    clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pAddNeoInfoEntry(.Key,
                                                                   .Id.ToString("D4"),
                                                                   "001",
                                                                   fsGetScreenModelNamesFromInnerModelNames(.Model),
                                                                   String.Empty,
                                                                   String.Empty,
                                                                   String.Empty,
                                                                   String.Empty,
                                                                   String.Empty,
                                                                   .IP,
                                                                   String.Empty,
                                                                   .Gateway,
                                                                   "1-8 (8)",
                                                                   localPort.ToString)
                    ' The collection is keyed by the Id string, matching the collection built in
                    ' the normal path.
                    colMaster.Add(master.Id.ToString, master.Id.ToString)
                End With

                ' Even with no master, the view receives an empty collection, so it does not keep
                ' waiting for data.
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pDataRefreshed(colMaster)
                clsNEOcGUI.pHideWaitDialog()
                colMaster.Clear()
            Else
                'No hay ni master ni backup
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pDataRefreshed(New Collection)
            End If
            ' Jumps to bye so the wait dialog is hidden and the mutex released.
            GoTo bye
        End If

        'Refrescar la vista
        If clsNEOcGUI.frmMain.viewProps.viewNeoInfo Is Nothing OrElse Not clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbIsVisible Then GoTo bye

        'Recopilar información para la vista de información
        Dim key As String = clsNEOcGUI.frmMain.viewProps.viewFilters.fsGetCurrentKey()
        'Cargar datos de todos los controladores y extensiones de la planta
        'NOTE: Como la vista se ha cambiado desde el combo de filtros todas las extensiones se deben representar independientemente de si pertenecen a un master en concreto
        Dim eq As IEquipment = Nothing
        Dim dev As MELDAREL.Device.NEO240EN = Nothing

        ' These working values are reused for every device in the loop. Most are reset per row
        ' below.
        Dim nFlexnetId As String = "0"
        Dim neoExtOutputs As String = String.Empty
        Dim neoInfoModel As String = String.Empty
        Dim neoInfoPlace As String = String.Empty
        Dim neoInfoSerial As String = String.Empty
        Dim neoInfoSOver As String = String.Empty
        Dim neoInfoAppVer As String = String.Empty
        Dim neoInfoMAC As String = String.Empty
        Dim neoInfoIP As String = String.Empty
        Dim neoInfoGateway As String = String.Empty
        Dim neoInfoOnlineNeoStatus As String = String.Empty
        ' The port stays 0 whenever the cloud link is off.
        Dim gRpcLocalPort As Integer = 0

        Dim col As Collection
        Dim neoPlus As Boolean

        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbIsInEditMode()
        If General.Sistema.WorkMode = Sys.WorkingMode.Online Then
            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pEnableOnlineControls(True)
        Else
            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pEnableOnlineControls(False)
        End If

        ' A pending neoUpdateOther only marks the view as needing a refresh and clears the flag.
        ' The rows are rebuilt on a later call, when fbNeedDataRefresh returns True.
        If neoUpdateOther Then
            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
            neoUpdateOther = False
        ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbNeedDataRefresh() Then
            'Recrear una colección con los equipos encontrados que hay que representar en forma de lista
            col = New Collection

            'Solo para extensiones, nos guardamos el flexnetId para poder conseguir la info más actualizada en tiempo-real
            'Al estar unidas entre sí es independinte de tener más de un master
            For Each eq In General.Sistema.Equipment
                'Revisar de qué objeto se trata puesto que comparten el mismo interfaz pero son de tipos distintos
                If eq.GetType = GetType(NEO) _
                 Or eq.GetType = GetType(NEOExtension) Then
                    ' nFlexnetId, neoPlus, neoInfoModel and neoExtOutputs are set per type before
                    ' the key filter is checked.
                    If eq.GetType = GetType(NEO) Then
                        'Index forced to "001" to increment readability in the view
                        dev = CType(eq, NEO).DLLReference
                        ' Controllers get the fixed index "001", and their model suffix names them
                        ' as backup or main.
                        nFlexnetId = "001"
                        neoPlus = CType(eq, NEO).IsNeoPlus
                        If CType(eq, NEO).IsBackup Then
                            neoInfoModel = " " & My.Resources.StringResources.EquipoControladorBackup
                        Else
                            neoInfoModel = " " & My.Resources.StringResources.EquipoControladorPrincipal
                        End If
                        ' The outputs column for a controller counts from 1. For example, 16
                        ' outputs gives "1-16 (16)".
                        neoExtOutputs = "1-" & dev.NeoConfig.deviceInfo.outputsCount.ToString & " (" & dev.NeoConfig.deviceInfo.outputsCount.ToString & ")"
                    ElseIf eq.GetType = GetType(NEOExtension) Then
                        'Index leads the Id to avoid sorting only by Flexnet slave ordering
                        dev = CType(eq, NEOExtension).DLLReference
                        ' The Flexnet Id is padded to three digits, so 3 becomes "003".
                        nFlexnetId = CType(eq, NEOExtension).FlexnetId.ToString("000")
                        neoPlus = CType(eq, NEOExtension).IsNeoPlus
                        neoInfoModel = String.Empty
                        ' The range runs from the first channel to first + count - 1. For example,
                        ' first channel 17 with 8 outputs gives "17-24 (8)".
                        neoExtOutputs = CType(eq, NEOExtension).FirstOutputChannelId.ToString & "-" & (CType(eq, NEOExtension).FirstOutputChannelId + CType(eq, NEOExtension).OutputCount - 1).ToString & " (" & CType(eq, NEOExtension).OutputCount.ToString & ")"
                    End If
                    ' A row is added when the equipment key equals the filter key, when the key is
                    ' "DEVext" and the equipment is an extension, or when the key is "DEVctrl" and
                    ' it is a controller.
                    If eq.Key = key Or (eq.GetType = GetType(NEOExtension) And key = "DEVext") Or (eq.GetType = GetType(NEO) And key = "DEVctrl") Then
                        'Extensiones y NEO controladores
                        Dim uInfoEq As MELDAREL.Device.NEO240EN.sNEO240EN_NEO_CONFIG = dev.NeoConfig

                        'Resolver modelo, lugar, serie
                        neoInfoPlace = String.Empty
                        neoInfoSerial = String.Empty
                        neoInfoSOver = String.Empty
                        neoInfoAppVer = String.Empty
                        neoInfoMAC = String.Empty
                        neoInfoIP = String.Empty
                        neoInfoGateway = String.Empty
                        neoInfoOnlineNeoStatus = String.Empty
                        gRpcLocalPort = 0
                        ' The status column is filled only online, and only for extensions.
                        ' Controllers and offline rows leave it empty.
                        If General.Sistema.WorkMode = Sys.WorkingMode.Online AndAlso eq.GetType = GetType(NEOExtension) Then
                            'Extensions available states:
                            'Ok
                            'No compatible (extension not compatible)
                            'No supported (extension model not compatible)
                            'Blocked (extension assigned to another master)
                            If CType(eq, NEOExtension).DLLReference.Connected Then
                                ' The status checks run in order and the first failure wins: the
                                ' model code does not map to the reported model, the reported
                                ' model differs from the configured one, the firmware is
                                ' incompatible, then the master assignment, then the ring link.
                                If fsGetInnerModelStringFromModelCode(CType(eq, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelCode) <> CType(eq, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelo Then
                                    neoInfoOnlineNeoStatus = My.Resources.StringResources.ErrorModeloDeEquipoDesconocido
                                ElseIf eq.Model <> CType(eq, NEOExtension).DLLReference.NeoConfig.deviceInfo.modelo Then
                                    neoInfoOnlineNeoStatus = My.Resources.StringResources.ErrorEquipoModeloNoEsperado
                                ElseIf Not fbCheckCompatibleEtxFirmware(CType(eq, NEOExtension).DLLReference.EtxFwVer) Then
                                    neoInfoOnlineNeoStatus = My.Resources.StringResources.ErrorFirmwareNoCompatibleCorto
                                Else
                                    ' A Nothing master IP, or one that differs from the expected
                                    ' master, yields the Cogido text. With master-backup enabled,
                                    ' the expected master is MainMasterIP; otherwise it is the
                                    ' active controller's own IP.
                                    If CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP Is Nothing Then
                                        'Not assigned
                                        neoInfoOnlineNeoStatus = My.Resources.StringResources.Cogido
                                        'Figure out if it's assigned to another NEO master
                                    ElseIf Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable _
                                       AndAlso Not String.Join(".", CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP) = String.Join(".", General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.ethConfig.ip) Then
                                        neoInfoOnlineNeoStatus = My.Resources.StringResources.Cogido
                                    ElseIf General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable _
                                       AndAlso Not String.Join(".", CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.masterIP) = String.Join(".", General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) Then
                                        'Take into account the case in which MASTER BKP uses MASTER MAIN as backup
                                        neoInfoOnlineNeoStatus = My.Resources.StringResources.Cogido
                                    ElseIf CType(eq, NEOExtension).DLLReference.NeoConfig.flexnetSlaveConfig.linkActive = False Then
                                        'No flexnet link through the ring
                                        neoInfoOnlineNeoStatus = My.Resources.StringResources.FLT
                                    Else
                                        'Extension is linked
                                        neoInfoOnlineNeoStatus = My.Resources.StringResources.Ok
                                    End If
                                End If
                            Else
                                ' Extensions that are not connected show SinConexion, and no other
                                ' status checks run.
                                neoInfoOnlineNeoStatus = My.Resources.StringResources.SinConexion
                            End If
                        End If
                        ' Trim removes NUL characters from both ends of the device's text fields,
                        ' and Nothing fields stay empty.
                        If Not IsNothing(uInfoEq.deviceInfo.place) Then neoInfoPlace = uInfoEq.deviceInfo.place.Trim(vbNullChar)
                        If Not IsNothing(uInfoEq.deviceInfo.serial) Then neoInfoSerial = uInfoEq.deviceInfo.serial.Trim(vbNullChar)
                        If Not IsNothing(uInfoEq.deviceInfo.so_ver) Then neoInfoSOver = uInfoEq.deviceInfo.so_ver.Trim(vbNullChar)
                        If Not IsNothing(uInfoEq.deviceInfo.ap_ver) Then neoInfoAppVer = uInfoEq.deviceInfo.ap_ver.Trim(vbNullChar)

                        ' Users with the NEO_Advanced permission also see the build numbers. For
                        ' example, "1.4" with builds 45 and 12 becomes "1.4 (b45.12)".
                        If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.NEO_Advanced) Then
                            neoInfoAppVer = neoInfoAppVer & " (b" & uInfoEq.deviceInfo.etxBuildNum.ToString & "." & uInfoEq.deviceInfo.frontBuildNum.ToString & ")"
                        End If
                        ' The first six MAC bytes are formatted as two-digit uppercase hex joined
                        ' by colons, for example "00:1A:2B:3C:4D:5E".
                        If Not IsNothing(uInfoEq.deviceInfo.mac) Then neoInfoMAC = uInfoEq.deviceInfo.mac(0).ToString("X2") & ":" & uInfoEq.deviceInfo.mac(1).ToString("X2") & ":" & uInfoEq.deviceInfo.mac(2).ToString("X2") & ":" & uInfoEq.deviceInfo.mac(3).ToString("X2") & ":" & uInfoEq.deviceInfo.mac(4).ToString("X2") & ":" & uInfoEq.deviceInfo.mac(5).ToString("X2")
                        If eq.GetType = GetType(NEO) Then
                            neoInfoIP = CType(eq, NEO).IP
                        Else
                            neoInfoIP = CType(eq, NEOExtension).IP
                        End If
                        ' Gateway bytes are joined with dots, just as the master IPs are compared
                        ' above.
                        If Not IsNothing(uInfoEq.ethConfig.gateway) Then neoInfoGateway = String.Join(".", uInfoEq.ethConfig.gateway)

                        'Fetch last connection port
                        If cloudConnActive Then L4ToGrpcBridge.GetUdpDataStreamLocalPort(neoInfoIP, 60000, gRpcLocalPort)

                        ' The column order here must match the pAddNeoInfoEntry call in the
                        ' fallback path above.
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pAddNeoInfoEntry(eq.Key,
                                                                       eq.Id.ToString("D4"),
                                                                       nFlexnetId,
                                                                       fsGetScreenModelNamesFromInnerModelNames(eq.Model) & neoInfoModel,
                                                                       neoInfoOnlineNeoStatus,
                                                                       neoInfoPlace,
                                                                       neoInfoSerial,
                                                                       neoInfoSOver,
                                                                       neoInfoAppVer,
                                                                       neoInfoIP,
                                                                       neoInfoMAC,
                                                                       neoInfoGateway,
                                                                       neoExtOutputs,
                                                                       gRpcLocalPort.ToString)

                        'Construir colección
                        col.Add(eq.Id.ToString, eq.Id.ToString)
                        ' The collection key is the Id string, so a duplicate Id raises an error,
                        ' which jumps to bye and stops the list being built.
                        uInfoEq = Nothing
                    End If
                End If
            Next

            ' The Id collection is passed to pDataRefreshed and then cleared.
            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pDataRefreshed(col)
            clsNEOcGUI.pHideWaitDialog()
            col.Clear()
        End If

' The wait dialog is hidden on every exit path, whether or not a refresh took place.
bye:
        clsNEOcGUI.pHideWaitDialog()
        ' As with any Mutex, the release must happen on the thread that acquired it in WaitOne.
        mutProcessingOther.ReleaseMutex()
    End Sub


End Module

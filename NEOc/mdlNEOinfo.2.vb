''' <summary>
''' Handles user actions in the NEO info view: editing a device's place, starting and stopping the
''' refresh timer, detaching the master or backup controller, and filling the info list. The
''' retrieval routine runs one call at a time through mutProcessingOther. It filters the system's
''' NEO and NEOExtension equipment by the key selected in the filters view and builds each row's
''' role, channel range and connection state. It then hands the view a collection of the Ids shown.
''' Other actions only call pNeedDataRefresh, so the list is rebuilt on a later retrieval. When the
''' master is unavailable, only the current controller is listed with placeholder values.
''' </summary>
Module mdlNEOinfo

#Region "NEO info: user actions management functions"

    Friend Sub hGui_NeoInfoEditPlace(key As String, place As String)
        Dim eqNeoNeoExt As IEquipment = Nothing
        Dim neoNeoExt As MELDAREL.Device.NEO240EN = Nothing

        ' An empty or null key leaves the device Nothing, and the whole routine then does nothing.
        If key IsNot Nothing AndAlso
           key <> String.Empty Then

            eqNeoNeoExt = General.Sistema.getEquipment(key)
            ' GetType Is compares exact types, so a subclass of NEO or NEOExtension would not be
            ' matched and would be ignored.
            If eqNeoNeoExt.GetType Is GetType(NEO) Then
                neoNeoExt = DirectCast(eqNeoNeoExt, NEO).DLLReference
            ElseIf eqNeoNeoExt.GetType Is GetType(NEOExtension) Then
                neoNeoExt = DirectCast(eqNeoNeoExt, NEOExtension).DLLReference
            End If

        End If

        If neoNeoExt IsNot Nothing Then

            place = mdlMain.fsValidateStringForNEO(place)
            ' The place is cleaned first and then capped at 30 characters, so a 35-character text
            ' keeps only its first 30.
            If place.Length > 30 Then
                place = place.Substring(0, 30)
            End If

            Dim result As Collection = neoNeoExt.foSetPlace(place, False)

            ' A result state other than 1, or working offline, flags the view for a refresh. Or
            ' evaluates both sides. The result is passed to pShowErrorDialog in every case.
            If result("state") <> 1 Or
               General.Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
            End If
            pShowErrorDialog(result, "")

        End If

    End Sub

    Friend Sub hGui_NeoInfoStartRefresh(waitTxt As String)

        ' The wait dialog is shown before the timer starts. hAPI_NeoInfoDataRetrieval hides the
        ' wait dialog on every exit, including its error path.
        clsNEOcGUI.pShowWaitDialog(waitTxt, mdlOEM.STR_APP_NAME)
        tmrNEOInfoDataRetrieval.Start()

    End Sub

    Friend Sub hGui_NeoInfoStopRefresh()

        ' This only stops the timer. A retrieval already running still finishes and releases the
        ' mutex itself.
        tmrNEOInfoDataRetrieval.Stop()

    End Sub

    ''' <summary>
    ''' Only a key matching the current master or the backup controller has any effect. Any other
    ''' key falls through without a message.
    ''' </summary>
    Friend Sub hGui_RemoveNEOmaster(key As String)

        'Try to find selected equipment in the system and unassign both connection to the user and assignation to the NEO controller
        Dim eq As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_MASTER)
        Dim UDPDataStreamKey As String
        If eq IsNot Nothing AndAlso eq.Key = key Then
            ' After a Yes answer, events edit mode is left first, then the working mode is
            ' changed, the attached flag is cleared and the equipment is removed. The info list is
            ' then cleared and flagged, the project is marked modified, and all views are redrawn.
            If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEliminarControladorDelSistema, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = Windows.Forms.DialogResult.Yes Then
                hGui_ExitEventsEditMode(False)  'In EventsEdit mode actions are hGuiProgressive instead of transactional ...
                pSetSystemWorkingMode(False, False, True)
                General.Sistema.SysStatus.SysCtrlAttached = False
                General.Sistema.removeEquipment(eq.Key)
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                appModel.SetModifiedProject()
                pSys2GUIviews()
                clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
                ' With the cloud connection active, the UDP data stream keyed by the master's IP
                ' is removed unless discovery still lists that IP as an online master. The stream
                ' of every "neoextension" or "neoextensionplus" equipment is removed
                ' unconditionally.
                If cloudConnActive Then
                    UDPDataStreamKey = eq.IP
                    If Not mdlDiscover.colOnlineNeoMasters.ContainsKey(UDPDataStreamKey) Then
                        L4ToGrpcBridge.RemoveUdpDataStream(UDPDataStreamKey, 60000, False)
                    End If
                    For Each equip In General.Sistema.Equipment
                        If equip.Type = "neoextension" OrElse equip.Type = "neoextensionplus" Then
                            UDPDataStreamKey = DirectCast(equip, NEOExtension).IP
                            L4ToGrpcBridge.RemoveUdpDataStream(UDPDataStreamKey, 60000, False)
                        End If
                    Next
                End If
            End If
        Else
            eq = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_BACKUP)
            If eq IsNot Nothing Then
                If eq.Key = key Then
                    ' Removing the backup is refused with a warning while online. Offline, it
                    ' follows the master's steps without leaving edit mode or changing the working
                    ' mode, and it also calls pUpdateMasterBackupConfig.
                    If General.Sistema.WorkMode = Sys.WorkingMode.ONLINE Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoConfiguracionMasterBackupSoloOffline, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Else
                        If clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEliminarControladorBackupDelSistema, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False) = Windows.Forms.DialogResult.Yes Then
                            General.Sistema.SysStatus.SysCtrlBackupAttached = False
                            General.Sistema.removeEquipment(eq.Key)
                            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pClearList()
                            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()
                            appModel.SetModifiedProject()
                            pSys2GUIviews()
                            clsNEOcGUI.frmMain.UpdateCurrentMainFormView()
                            pUpdateMasterBackupConfig()
                            If cloudConnActive Then
                                UDPDataStreamKey = eq.IP
                                If Not mdlDiscover.colOnlineNeoMasters.ContainsKey(UDPDataStreamKey) Then
                                    L4ToGrpcBridge.RemoveUdpDataStream(UDPDataStreamKey, 60000, False)
                                End If
                                For Each equip In General.Sistema.Equipment
                                    If equip.Type = "neoextension" OrElse equip.Type = "neoextensionplus" Then
                                        UDPDataStreamKey = DirectCast(equip, NEOExtension).IP
                                        L4ToGrpcBridge.RemoveUdpDataStream(UDPDataStreamKey, 60000, False)
                                    End If
                                Next
                            End If

                        End If
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the rows of the NEO info view from the system's equipment when the master is
    ''' available. Otherwise it shows the current controller with placeholder values. Any runtime
    ''' error jumps to ErrorManage.
    ''' </summary>
    Friend Sub hAPI_NeoInfoDataRetrieval()

        On Error GoTo ErrorManage
        Dim EquipKey As String
        Dim EquipBase As IEquipment

        'Group of values to be exposed in the info list
        Dim ID As String
        Dim Channels As String
        Dim NeoMasterIP As String
        Dim Place As String
        Dim Serial As String
        Dim SoVersion As String
        Dim Active As String
        Dim Mac As String
        Dim EquipIP As String
        Dim Gateway As String
        Dim State As String

        Dim neomasterLocalPort As Integer

        Dim NewNeoInfoList As Collection

        Dim Neo240EN As MELDAREL.Device.NEO240EN

        ' The routine waits up to 100 ms for the mutex and returns without touching the view if
        ' another holder keeps it. Each later exit releases the mutex exactly once.
        If Not mutProcessingOther.WaitOne(100) Then Exit Sub

        ' Full rows are built only when the master check returns OK and the view exists and is
        ' visible. Otherwise the else branch fills the placeholder row.
        If fcCheckNeoMasterAvailable.item("state") = mdlMain.API_RESULT.OK Then

            If Not clsNEOcGUI.frmMain.viewProps.viewNeoInfo Is Nothing Then

                If clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbIsVisible Then

                    ' This key selects which equipment gets a row, either one device key or a
                    ' group key handled in the filter below.
                    EquipKey = clsNEOcGUI.frmMain.viewProps.viewFilters.fsGetCurrentKey

                    EquipBase = Nothing
                    Neo240EN = Nothing

                    'Default values
                    ID = "0"
                    Channels = String.Empty
                    NeoMasterIP = String.Empty
                    Place = String.Empty
                    Serial = String.Empty
                    SoVersion = String.Empty
                    Active = String.Empty
                    Mac = String.Empty
                    EquipIP = String.Empty
                    Gateway = String.Empty
                    State = String.Empty
                    neomasterLocalPort = 0

                    Dim InEditMode As Boolean = clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbIsInEditMode()
                    ' Online-only controls in the view are enabled exactly when the system works
                    ' online.
                    If General.Sistema.WorkMode = Sys.WorkingMode.ONLINE Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pEnableOnlineControls(True)
                    Else
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pEnableOnlineControls(False)
                    End If

                    ' A pending neoUpdateOther request only flags the view and clears itself. The
                    ' data is rebuilt on a later call, once fbNeedDataRefresh reports true.
                    If neoUpdateOther Then

                        'Refresh the view with the command
                        clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pNeedDataRefresh()

                        'Reset the command
                        neoUpdateOther = False

                    Else

                        'Method executed to get data about connected NEO Extensions
                        If clsNEOcGUI.frmMain.viewProps.viewNeoInfo.fbNeedDataRefresh Then

                            'Retrieve the base & extensions data and fill up the GUI item accordingly
                            NewNeoInfoList = New Collection
                            For Each EquipBase In General.Sistema.Equipment
                                ' ID, Channels and NeoMasterIP are computed for every NEO or
                                ' NEOExtension before the key filter. Only the matching equipment
                                ' produces a row.
                                If EquipBase.GetType Is GetType(NEO) Or EquipBase.GetType Is GetType(NEOExtension) Then

                                    If EquipBase.GetType Is GetType(NEO) Then
                                        Neo240EN = DirectCast(EquipBase, NEO).DLLReference
                                        ID = "001"
                                        If DirectCast(EquipBase, NEO).IsBackup Then
                                            NeoMasterIP = " " + My.Resources.StringResources.EquipoControladorBackup
                                        Else
                                            NeoMasterIP = " " + My.Resources.StringResources.EquipoControladorPrincipal
                                        End If
                                        ' A controller always gets ID "001", a role label after
                                        ' its model name, and channels starting at 1. For example,
                                        ' 8 outputs give "1-8 (8)".
                                        Channels = "1-" +
                                            Neo240EN.NeoConfig.deviceInfo.outputsCount.ToString +
                                            " (" +
                                            Neo240EN.NeoConfig.deviceInfo.outputsCount.ToString +
                                            ")"

                                    ElseIf EquipBase.GetType Is GetType(NEOExtension) Then
                                        Neo240EN = DirectCast(EquipBase, NEOExtension).DLLReference
                                        ' The ID is the three-digit Flexnet id, so 3 gives "003".
                                        ' The range runs from the first output channel across
                                        ' OutputCount channels, so first channel 9 with 8 outputs
                                        ' gives "9-16 (8)".
                                        ID = DirectCast(EquipBase, NEOExtension).FlexnetId.ToString("000")

                                        NeoMasterIP = String.Empty
                                        Channels = DirectCast(EquipBase, NEOExtension).FirstOutputChannelId.ToString _
                                            + "-" _
                                            + (DirectCast(EquipBase, NEOExtension).FirstOutputChannelId + DirectCast(EquipBase, NEOExtension).OutputCount - 1).ToString _
                                            + " (" _
                                            + DirectCast(EquipBase, NEOExtension).OutputCount.ToString _
                                            + ")"
                                    End If

                                    ' A row is added when the equipment key matches, or when the
                                    ' selection is "DEVext" for every extension or "DEVctrl" for
                                    ' every controller. And evaluates both sides.
                                    If EquipBase.Key = EquipKey Or
                                       (EquipBase.GetType Is GetType(NEOExtension) And EquipKey = "DEVext") Or
                                       (EquipBase.GetType Is GetType(NEO) And EquipKey = "DEVctrl") Then

                                        With Neo240EN.NeoConfig

                                            'Clean up old information that should be refreshed
                                            Place = String.Empty
                                            Serial = String.Empty
                                            SoVersion = String.Empty
                                            Active = String.Empty
                                            Mac = String.Empty
                                            EquipIP = String.Empty
                                            Gateway = String.Empty
                                            State = String.Empty
                                            neomasterLocalPort = 0

                                            ' State is computed only for extensions while online.
                                            ' Controllers and offline rows keep an empty state.
                                            If General.Sistema.WorkMode = Sys.WorkingMode.ONLINE AndAlso EquipBase.GetType Is GetType(NEOExtension) Then
                                                If Neo240EN.Connected Then
                                                    ' The checks run in order, and the first hit wins.
                                                    ' They test an unknown model code, a model different
                                                    ' from the project's, and incompatible firmware.
                                                    ' Next they test a missing master IP, or a master IP
                                                    ' that differs from the current controller's IP, or
                                                    ' from its MainMasterIP when backup is enabled; any
                                                    ' of these shows the Cogido text. An inactive link
                                                    ' shows FLT, and otherwise Ok. IPs are compared as
                                                    ' dot-joined strings.
                                                    If fsGetInnerModelStringFromModelCode(Neo240EN.NeoConfig.deviceInfo.modelCode) <> Neo240EN.NeoConfig.deviceInfo.modelo Then
                                                        State = My.Resources.StringResources.ErrorModeloDeEquipoDesconocido
                                                    ElseIf EquipBase.Model <> Neo240EN.NeoConfig.deviceInfo.modelo Then
                                                        State = My.Resources.StringResources.ErrorEquipoModeloNoEsperado
                                                    ElseIf Not fbCheckCompatibleEtxFirmware(Neo240EN.EtxFwVer) Then
                                                        State = My.Resources.StringResources.ErrorFirmwareNoCompatibleCorto
                                                    ElseIf Neo240EN.NeoConfig.flexnetSlaveConfig.masterIP Is Nothing Then
                                                        State = My.Resources.StringResources.Cogido
                                                    ElseIf Not General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_CURRENT).DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso
                                                           String.Join(".", Neo240EN.NeoConfig.flexnetSlaveConfig.masterIP) <> String.Join(".", General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_CURRENT).DLLReference.NeoConfig.ethConfig.ip) Then
                                                        State = My.Resources.StringResources.Cogido
                                                    ElseIf General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_CURRENT).DLLReference.NeoConfig.deviceInfo.masterBkpConfig.enable AndAlso
                                                           String.Join(".", Neo240EN.NeoConfig.flexnetSlaveConfig.masterIP) <> String.Join(".", General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_CURRENT).DLLReference.NeoConfig.deviceInfo.masterBkpConfig.MainMasterIP) Then
                                                        State = My.Resources.StringResources.Cogido
                                                    ElseIf Not Neo240EN.NeoConfig.flexnetSlaveConfig.linkActive Then
                                                        State = My.Resources.StringResources.FLT
                                                    Else
                                                        State = My.Resources.StringResources.Ok
                                                    End If
                                                Else
                                                    State = My.Resources.StringResources.SinConexion
                                                End If
                                            End If

                                            If .deviceInfo.place IsNot Nothing Then
                                                ' Device strings are stripped of null characters at
                                                ' both ends before display.
                                                Place = .deviceInfo.place.Trim(vbNullChar)
                                            End If
                                            If .deviceInfo.serial IsNot Nothing Then
                                                Serial = .deviceInfo.serial.Trim(vbNullChar)
                                            End If
                                            If .deviceInfo.so_ver IsNot Nothing Then
                                                SoVersion = .deviceInfo.so_ver.Trim(vbNullChar)
                                            End If
                                            If .deviceInfo.ap_ver IsNot Nothing Then
                                                Active = .deviceInfo.ap_ver.Trim(vbNullChar)
                                            End If
                                            ' Users with advanced permission see build numbers
                                            ' appended. For example, builds 12 and 4 give "
                                            ' (b12.4)".
                                            If clsNEOcGUI.currentProfile.fbGetPermission(clsUserProfile.appPermissions.NEO_Advanced) Then
                                                'If user has advanced permissions then show firmware build number
                                                Active += " (b" + .deviceInfo.etxBuildNum.ToString + "." + .deviceInfo.frontBuildNum.ToString + ")"
                                            End If
                                            If .deviceInfo.mac IsNot Nothing Then
                                                ' The MAC is built from the first six bytes as two
                                                ' uppercase hex digits each, joined by colons, so a
                                                ' byte value 10 shows as "0A".
                                                Mac = .deviceInfo.mac(0).ToString("X2") + ":" +
                                                    .deviceInfo.mac(1).ToString("X2") + ":" +
                                                    .deviceInfo.mac(2).ToString("X2") + ":" +
                                                    .deviceInfo.mac(3).ToString("X2") + ":" +
                                                    .deviceInfo.mac(4).ToString("X2") + ":" +
                                                    .deviceInfo.mac(5).ToString("X2")
                                            End If

                                            If EquipBase.GetType Is GetType(NEO) Then
                                                EquipIP = DirectCast(EquipBase, NEO).IP
                                            Else
                                                EquipIP = DirectCast(EquipBase, NEOExtension).IP
                                            End If
                                            If Not .ethConfig.gateway Is Nothing Then
                                                Gateway = String.Join(".", .ethConfig.gateway)
                                            End If

                                            ' The local port is looked up only with the cloud
                                            ' connection active. Otherwise it stays 0 and shows as
                                            ' "0".
                                            If cloudConnActive Then L4ToGrpcBridge.GetUdpDataStreamLocalPort(EquipIP, 60000, neomasterLocalPort)

                                            ' The equipment Id is padded to four digits, so 7
                                            ' shows as "0007".
                                            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pAddNeoInfoEntry(
                                                EquipBase.Key,
                                                EquipBase.Id.ToString("D4"),
                                                ID,
                                                fsGetScreenModelNamesFromInnerModelNames(EquipBase.Model) & NeoMasterIP,
                                                State,
                                                Place,
                                                Serial,
                                                SoVersion,
                                                Active,
                                                EquipIP,
                                                Mac,
                                                Gateway,
                                                Channels,
                                                neomasterLocalPort.ToString
                                                )

                                            ' The Collection is keyed by Id. A duplicate Id raises
                                            ' an error, which jumps to ErrorManage.
                                            NewNeoInfoList.Add(EquipBase.Id.ToString, EquipBase.Id.ToString)

                                        End With

                                    End If

                                End If

                            Next EquipBase

                            'Retrieve the data to the View and empty the iternal list
                            clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pDataRefreshed(NewNeoInfoList)

                            clsNEOcGUI.pHideWaitDialog()

                            NewNeoInfoList.Clear()

                        End If

                    End If

                End If

            End If

        Else

            'Check if there is a current NEO controller
            Dim eq As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_CURRENT)
            If eq IsNot Nothing Then
                ' This fallback row uses the controller's key, IP and gateway, a fixed ID "001"
                ' and channels "1-8 (8)", with all device fields left empty.
                Dim CtrlNeoInfoList As New Collection
                Dim CtrlLocalPort As Integer
                With eq
                    ' As in the main path, the local port is filled only with the cloud connection
                    ' active and otherwise stays 0.
                    If cloudConnActive Then L4ToGrpcBridge.GetUdpDataStreamLocalPort(.IP, 60000, CtrlLocalPort)
                    clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pAddNeoInfoEntry(
                        .Key,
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
                        CtrlLocalPort.ToString)
                    CtrlNeoInfoList.Add(eq.Id.ToString, eq.Id.ToString)
                End With
                'Retrieve the data to the View and empty the iternal list
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pDataRefreshed(CtrlNeoInfoList)

                clsNEOcGUI.pHideWaitDialog()

                CtrlNeoInfoList.Clear()
            Else
                ' With no current controller, the view receives an empty Id collection.
                clsNEOcGUI.frmMain.viewProps.viewNeoInfo.pDataRefreshed(New Collection)
            End If

        End If

        ' This final hide covers the paths that did not hide the dialog earlier, such as a hidden
        ' view or no refresh pending.
        clsNEOcGUI.pHideWaitDialog()

        mutProcessingOther.ReleaseMutex()

        Exit Sub

' Any runtime error lands here after the mutex was acquired. The dialog is hidden and the mutex is
' released so the next call can acquire it.
ErrorManage:

        '------------------------------------------
        'Exceptions manager
        '------------------------------------------
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

    End Sub

#End Region

End Module

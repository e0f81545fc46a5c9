' Handles two one-off GUI actions on NEO equipment: a software reset, and copying a device's local
' UDP stream address to the clipboard. Both first require fcCheckNeoMasterAvailable to report OK.
' Both end by passing a result collection, keyed "state", to pShowErrorDialog.
Imports MELDAREL.Device.NEO240EN
Imports LOG
Module mdlNeoOther

#Region "GUI"
    ''' <summary>
    ''' The key "DEVctrl" resets both the master and the dongle and ignores their reset results. Any
    ''' other key resets that single equipment and reports its result. Resets happen only in
    ''' ONLINE_MODE. Outside that mode, the "DEVctrl" branch leaves the collection empty, while the
    ''' other branch reports NO_SYSTEM_LINKED. Type checks use exact GetType, so only NEO and
    ''' NEOExtension are accepted.
    ''' </summary>
    Friend Sub hGui_ResetNEOdevice(ByVal key As String)

        Dim oRES As Collection = fcCheckNeoMasterAvailable()
        If oRES("state") = API_RESULT.OK Then

            ' Clearing drops the OK state from the availability check, so the dialog sees only
            ' what the reset adds.
            oRES.Clear()

            If key = "DEVctrl" Then
                Dim dev As IEquipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SELECTION_NEOMASTER)
                Dim devDongle As IEquipment = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SELECTION_NEODONGLE)

                If General.Sistema.WorkMode = Sys.WorkingMode.ONLINE_MODE Then
                    If General.Sistema.SysStatus.SysEmg = False Then
                        If dev IsNot Nothing Then CType(dev, NEO).DLLReference.foSetSoftwareReset()
                        If devDongle IsNot Nothing Then CType(devDongle, NEO).DLLReference.foSetSoftwareReset()
                    Else
                        oRES.Add(NEO_RESULT.DEVICE_NOT_OPERATIVE, "state")
                    End If
                End If
            Else
                Dim dev As IEquipment = General.Sistema.getEquipment(key)
                If General.Sistema.WorkMode = Sys.WorkingMode.ONLINE_MODE Then
                    If dev IsNot Nothing Then
                        If dev.GetType Is GetType(NEO) Then
                            If CType(dev, NEO).DLLReference.Connected Then
                                oRES = CType(dev, NEO).DLLReference.foSetSoftwareReset()
                            Else
                                oRES.Add(NEO_RESULT.ERROR_CONNECTING, "state")
                            End If
                        ElseIf dev.GetType Is GetType(NEOExtension) Then
                            If CType(dev, NEOExtension).DLLReference.Connected Then
                                oRES = CType(dev, NEOExtension).DLLReference.foSetSoftwareReset()
                            Else
                                oRES.Add(NEO_RESULT.ERROR_CONNECTING, "state")
                            End If
                        Else
                            oRES.Add(NEO_RESULT.DEVICE_NOT_SUPPORTED, "state")
                        End If
                    Else
                        oRES.Add(NEO_RESULT.DEVICE_NOT_FOUND, "state")
                    End If
                Else
                    oRES.Add(API_RESULT.NO_SYSTEM_LINKED, "state")
                End If
            End If
        End If

        pShowErrorDialog(oRES)

    End Sub

    Friend Sub hGui_ECloudGetDeviceLink(key As String)

        Dim oRes As New Collection
        Dim typedIP As String
        Dim udpLocalPort As Integer


        If Not cloudConnActive Then
            oRes.Add(API_RESULT.ERROR_ECLOUD_MODE_NOT_ACTIVE, "state")
            GoTo hGui_ECloudGetDeviceLink_Exit
        End If

        oRes = fcCheckNeoMasterAvailable()
        If oRes("state") <> API_RESULT.OK Then
            GoTo hGui_ECloudGetDeviceLink_Exit
        End If

        Dim dev As IEquipment = General.Sistema.getEquipment(key)

        oRes.Clear()

        If dev IsNot Nothing Then
            If dev.GetType() Is GetType(NEO) Then
                typedIP = CType(dev, NEO).IP
            ElseIf dev.GetType() Is GetType(NEOExtension) Then
                typedIP = CType(dev, NEOExtension).IP
            Else
                ' With typedIP left as Nothing the bridge lookup below is skipped, so
                ' DEVICE_HAS_NO_LINK is the only state reported.
                typedIP = Nothing
                oRes.Add(API_RESULT.ERROR_ECLOUD_DEVICE_HAS_NO_LINK, "state")
            End If

            'Pedirle a L4grpcBridge que nos deevuleva el puerto local 
            If typedIP IsNot Nothing Then
                If L4ToGrpcBridge.GetUdpDataStreamLocalPort(typedIP, 60000, udpLocalPort) Then
                    My.Computer.Clipboard.SetText("127.0.0.1:" + udpLocalPort.ToString())
                Else
                    oRes.Add(API_RESULT.ERROR_ECLOUD_DEVICE_HAS_NO_LINK, "state")
                End If
            End If

        Else
            oRes.Add(NEO_RESULT.DEVICE_NOT_FOUND, "state")
        End If


hGui_ECloudGetDeviceLink_Exit:
        pShowErrorDialog(oRes)
        oRes.Clear()
    End Sub



#End Region

End Module

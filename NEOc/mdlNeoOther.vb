' Holds device-wide actions on NEO equipment: a software reset of one device or of both
' controllers, and, while the cloud connection is active, copying a local UDP endpoint for a
' device to the clipboard. Both routines first check master availability with
' fcCheckNeoMasterAvailable. Each builds a Collection whose "state" entry carries any failure code
' and ends by passing it to pShowErrorDialog.
Imports MELDAREL.Device.NEO240EN
#Region "Reset Module"

Module mdlNeoOther
    ''' <summary>
    ''' The key "DEVctrl" resets the main and backup controllers together; any other key is looked
    ''' up as a single device.
    ''' </summary>
    Friend Sub hGui_ResetNEOdevice(ByVal key As String)
        Dim rBack As Collection = fcCheckNeoMasterAvailable()
        Dim selEQ As IEquipment = Nothing

        If rBack("state") = API_RESULT.OK Then
            ' Cleared on success, so when no branch adds a "state" the dialog receives an empty
            ' collection; when the master check fails, its own result is shown unchanged.
            rBack.Clear()

            If key = "DEVctrl" Then
                Dim selNEO1 As IEquipment = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
                Dim selNEO2 As IEquipment = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.BACKUP_CONTROLLER)

                ' Controller resets run only Online and outside emergency mode. Their returned
                ' collections are discarded, and Offline adds no state at all.
                If Sistema.WorkMode = Sys.WorkingMode.Online Then
                    If Sistema.SysStatus.SysEmg = False Then
                        If selNEO1 IsNot Nothing Then
                            DirectCast(selNEO1, NEO).DLLReference.foSetSoftwareReset()
                        End If
                        If selNEO2 IsNot Nothing Then
                            DirectCast(selNEO2, NEO).DLLReference.foSetSoftwareReset()
                        End If
                    Else
                        rBack.Add(NEO_RESULT.EMERGENCY_MODE, "state")
                    End If
                End If

            Else
                selEQ = Sistema.getEquipment(key)
                If Sistema.WorkMode = Sys.WorkingMode.Online Then
                    If selEQ IsNot Nothing Then
                        If selEQ.GetType = GetType(NEO) Then
                            If DirectCast(selEQ, NEO).DLLReference.Connected = True Then
                                ' For a connected device, the reset's own result collection
                                ' replaces rBack.
                                rBack = DirectCast(selEQ, NEO).DLLReference.foSetSoftwareReset()
                            Else
                                rBack.Add(NEO_RESULT.CONN_ERR, "state")
                            End If
                        ElseIf selEQ.GetType = GetType(NEOExtension) Then
                            If DirectCast(selEQ, NEOExtension).DLLReference.Connected = True Then
                                rBack = DirectCast(selEQ, NEOExtension).DLLReference.foSetSoftwareReset()
                            Else
                                rBack.Add(NEO_RESULT.CONN_ERR, "state")
                            End If
                        Else
                            rBack.Add(NEO_RESULT.FUNC_NOT_AVAIL_BASE_DEVICE, "state")
                        End If
                    Else
                        rBack.Add(NEO_RESULT.EQK_NOT_RECOGNIZED, "state")
                    End If
                Else
                    ' Any work mode other than Online reports NO_SYSTEM_LINKED.
                    rBack.Add(API_RESULT.NO_SYSTEM_LINKED, "state")
                End If
            End If
        End If
        Call pShowErrorDialog(rBack, "")
    End Sub
    Friend Sub hGui_ECloudGetDeviceLink(ByVal key As String)
        Dim devIP As String
        Dim lP As Integer
        Dim rB As New Collection

        If Not cloudConnActive Then
            rB.Add(API_RESULT.ERROR_ECLOUD_MODE_NOT_ACTIVE, "state")
        Else
            ' rB is replaced by the availability result and cleared only after the check passes,
            ' so a failed check is shown as is.
            rB = fcCheckNeoMasterAvailable()
            If rB("state") = API_RESULT.OK Then
                Dim selEQ = Sistema.getEquipment(key)
                rB.Clear()
                If selEQ IsNot Nothing Then
                    If selEQ.GetType = GetType(NEO) Then
                        devIP = DirectCast(selEQ, NEO).IP
                    ElseIf selEQ.GetType = GetType(NEOExtension) Then
                        devIP = DirectCast(selEQ, NEOExtension).IP
                    Else
                        devIP = Nothing
                    End If
                    ' OrElse skips the port lookup when there is no IP, which is the case for
                    ' equipment that is neither NEO nor NEOExtension; a False from the lookup also
                    ' counts as no link.
                    If devIP Is Nothing OrElse L4ToGrpcBridge.GetUdpDataStreamLocalPort(devIP, 60000, lP) = False Then
                        rB.Add(API_RESULT.ERROR_ECLOUD_DEVICE_HAS_NO_LINK, "state")
                    Else
                        ' lP is used only on success; for example, a port of 50123 puts the
                        ' local-host address followed by ":50123" on the clipboard.
                        My.Computer.Clipboard.SetText("127.0.0.1:" + lP.ToString)
                    End If
                Else
                    rB.Add(NEO_RESULT.EQK_NOT_RECOGNIZED, "state")
                End If
            End If
        End If
        Call pShowErrorDialog(rB, "")
        rB.Clear()

    End Sub

End Module
#End Region

' Manages the VCC devices (model "VCC-64") that hang off the master NEO: it starts and stops a
' refresh timer, validates and applies VCC configuration, offers free addresses and zone numbers
' to the GUI, and fills the PAZC list view from the master's configuration. Each public routine
' first asks fcCheckNeoMasterAvailable and does its work only when the "state" item is
' API_RESULT.OK. Configuration changes call pNeedDataRefresh on the list view, and
' hAPI_PAZCdataRetrieval rebuilds the list on a later call, once that flag is set and the
' NEO_DATA_A_CONFIG data is up to date.
Imports MELDAREL.Device.NEO240EN

Module mdlPAZC 
#Region "Data refresh NEO_A_CONFIG"   
    
    ''' <summary>
    ''' Starts the PAZC data refresh timer
    ''' </summary>
    ''' <remarks>
    ''' Last update: 01/10/10
    ''' </remarks> 
    Friend Sub hGui_PAZCDevsStartRefresh(ByVal waitTxt As String)
        ' Starts the timer only; waitTxt is not read here.
        tmrPAZCdataRetrieval.Start()
    End Sub
    ''' <summary>
    ''' Stops the PAZC data refresh timer
    ''' </summary>
    ''' <remarks>
    ''' Last update: 01/10/10
    ''' </remarks>
    Friend Sub hGui_PAZCDevsStopRefresh()
        tmrPAZCdataRetrieval.Stop()
    End Sub
#End Region

#Region "Configuration"
    ''' <summary>
    ''' Configuration command VCC
    ''' </summary>
    ''' <param name="addr">Configuration parameter VCC address</param>
    ''' <param name="zone">Configuration parameter VCC zone</param>
    ''' <param name="desc">Configuration parameter VCC description</param>
    ''' <param name="add">True adds a new element, False updates an existing one</param>
    ''' <param name="fromDevice">Indicates the configuration comes from the device</param>
    ''' <param name="updateGui">Indicate gui updating is required</param>
    ''' <remarks>
    ''' Last update: 14/02/08
    ''' </remarks>
    Friend Sub hGui_PAZCconfig(ByVal addr As String, ByVal zone As String, ByVal desc As String, ByVal add As Boolean, Optional ByVal fromDevice As Boolean = False, Optional ByVal updateGui As Boolean = True)
        Dim apiResponse As Collection
        Dim DLLanswer As Byte
        Dim newPAZC As IEquipment
        Dim newPAZCmasterNeo As NEO
        Dim dll As MELDAREL.Device.NEO240EN.Neo240EN
        ' Every validation step below runs only after the master check succeeds; otherwise the
        ' check's own response is shown by the Else branch at the end.
        apiResponse = fcCheckNeoMasterAvailable()
        If apiResponse.Item("state") = mdlMain.API_RESULT.OK Then
            ' The description is passed through fsValidateStringForNEO before it is stored locally
            ' or sent to the device.
            desc = fsValidateStringForNEO(desc)
            If addr Is Nothing Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCnoEspecificada, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            ElseIf addr = String.Empty Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCnoEspecificada, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
            ' The address must be numeric and between 0 and 255 inclusive, checked as a Double, so
            ' "300" and "-1" are rejected here and "12" passes.
            If IsNumeric(addr) = False OrElse CDbl(addr) < 0 OrElse CDbl(addr) > 255 Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCincorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
            If zone Is Nothing Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorZonaNoEspecificada, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            ElseIf zone = String.Empty Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorZonaNoEspecificada, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
            ' The zone is only checked for being numeric here.
            If IsNumeric(zone) = False Then
                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorZonaIncorrecta, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Exit Sub
            End If
            newPAZCmasterNeo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_NEO)
            ' CByte accepts only 0 to 255. A numeric string outside that range is rejected by the
            ' address check above; fractions are rounded.
            If newPAZCmasterNeo.PAZCdirIsFree(CByte(addr)) = True Then
                newPAZC = New VCC
                With DirectCast(newPAZC, VCC)
                    .Address = addr
                    .Zone = zone
                    ' The VCC takes the master's IP, and two lines below it also takes the
                    ' master's Linked state.
                    .IP = newPAZCmasterNeo.IP
                End With
                ' The name is an ordinal built from the model string and the new equipment's Id.
                newPAZC.Name = General.Sistema.getOrdinalNameEquipment("VCC-64", newPAZC.Id)
                newPAZC.Description = desc
                newPAZC.Model = "VCC-64"
                newPAZC.Linked = newPAZCmasterNeo.Linked
                General.Sistema.addEquipment(newPAZC)
                ' The address is registered with the master under the equipment's key, so
                ' GetPAZCKeyByAddress can map a VCC address back to this device during list
                ' retrieval.
                newPAZCmasterNeo.AddPAZCdevice(newPAZC.Key, CByte(addr))
                newPAZC = Nothing
                If updateGui Then pSys2GUIviews()
                ' Flags the list view so the retrieval routine rebuilds it on a later call.
                clsNEOcGUI.frmMain.viewProps.viewPAZClist.pNeedDataRefresh()
                ' Configuration read from the device is not written back to it.
                If fromDevice = False Then
                    dll = newPAZCmasterNeo.DLLReference
                    apiResponse = dll.foSetConfigVCC(addr, CByte(zone), desc, True)
                    pShowErrorDialog(apiResponse, String.Empty)
                End If
            Else
                ' Address already in use: adding is refused, while updating sends the new settings
                ' to the device without changing the local equipment.
                If add = True Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCocupada, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
                Else
                    If fromDevice = False Then
                        dll = newPAZCmasterNeo.DLLReference
                        apiResponse = dll.foSetConfigVCC(addr, CByte(zone), desc, True)
                        clsNEOcGUI.frmMain.viewProps.viewPAZClist.pNeedDataRefresh()
                        pShowErrorDialog(apiResponse, String.Empty)
                    End If
                End If
            End If
        Else
            pShowErrorDialog(apiResponse, String.Empty)
        End If
    End Sub
    ''' <summary>
    ''' Retrieve available address for a new device from PAZC master neo
    ''' Neo is always selected as VCC master
    ''' </summary>
    ''' <param name="freeAddresses">Array of available addresses</param>
    ''' <remarks>
    ''' Creation date: 14/02/08
    ''' Revision: 25/01/08
    ''' </remarks>
    Friend Sub hGui_PAZCrequestFreeAddresses(ByRef freeAddresses() As String)
        ' Starts from the candidate addresses "0" to "7" and removes each address already used by
        ' a configured VCC. For example, VCCs at 1 and 3 leave "0","2","4","5","6","7".
        ' ArrayList.Remove does nothing for an address outside the list.
        Dim msg As Collection
        Dim tmp As ArrayList
        msg = fcCheckNeoMasterAvailable()
        If msg.Item("state") = mdlMain.API_RESULT.OK Then
            tmp = New ArrayList(New String() {"0", "1", "2", "3", "4", "5", "6", "7"})
            With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_NEO).DLLReference.NeoConfig
                If .vcc IsNot Nothing Then
                    For i1 As Integer = 0 To .vcc.Length - 1
                        tmp.Remove(.vcc(i1).addr.ToString)
                    Next i1
                End If
            End With
            freeAddresses = CType(tmp.ToArray(GetType(String)), String())
        Else
            ' With no master available, the caller gets a single "not available" entry instead of
            ' an empty array.
            freeAddresses = New String() {My.Resources.StringResources.NA}
        End If
    End Sub  
    ''' <summary>
    ''' Retrieve available zone for a new device from PAZC master neo
    ''' Neo is always selected as VCC master
    ''' </summary>
    ''' <param name="zones">Array of available zones</param>
    ''' <remarks>
    ''' Creation date: 14/02/08
    ''' Revision: 25/01/08
    ''' </remarks>
    Friend Sub hGui_PAZCrequestZones(ByRef zones() As String)
        ' Returns the numbers "1" to N as strings, where N is the number of entries in zm.zones,
        ' so three zones give "1","2","3". Only the count is used, not the zone contents.
        Dim msg As Collection
        Dim tmp As ArrayList
        msg = fcCheckNeoMasterAvailable()
        If msg.Item("state") = mdlMain.API_RESULT.OK Then
            With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_NEO).DLLReference.NeoConfig
                If .zm.zones IsNot Nothing Then
                    If .zm.zones.Length > 0 Then
                        ReDim zones(.zm.zones.Length - 1)
                        For i1 As Integer = 0 To zones.Length - 1
                            zones(i1) = (i1 + 1).ToString
                        Next i1
                    Else
                        zones = New String() {My.Resources.StringResources.NA}
                    End If
                Else
                    ' A missing zone array is treated the same as an empty one.
                    zones = New String() {My.Resources.StringResources.NA}
                End If

            End With
        Else
            zones = New String() {My.Resources.StringResources.NA}
        End If
    End Sub
#End Region    
 
    Friend Sub hAPI_PAZCdataRetrieval()
        ' Any runtime error jumps to errH, which hides the wait dialog and clears the running flag
        ' so later calls are not blocked.
        On Error GoTo errH
        ' Static keeps this flag between calls; a call made while a previous one is still running
        ' returns at once.
        Static fbProcessRunning As Boolean = False
        Dim cDevs As Collection
        Dim processingNeo As NEO
        Dim nDevs As Integer
        If fbProcessRunning = True Then Exit Sub
        fbProcessRunning = True
        If fcCheckNeoMasterAvailable().Item("state") = mdlMain.API_RESULT.OK Then
            ' Nothing is done unless the PAZC list view exists and is visible.
            If clsNEOcGUI.frmMain.viewProps.viewPAZClist IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewPAZClist.fbIsVisible Then
                processingNeo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.SYSCTRL_NEO)
                ' While the list is in edit mode, nothing is refreshed.
                If clsNEOcGUI.frmMain.viewProps.viewPAZClist.fbIsInEditMode Then
                ElseIf Not (processingNeo.DLLReference.OnDate(NEO_DATA_VERSIONS.NEO_DATA_A_CONFIG) Or Not General.Sistema.SysStatus.SysCtrlLinked) Then
                    clsNEOcGUI.frmMain.viewProps.viewPAZClist.pNeedDataRefresh()
                ElseIf clsNEOcGUI.frmMain.viewProps.viewPAZClist.fbNeedDataRefresh Then
                    cDevs = New Collection
                    If processingNeo.DLLReference.NeoConfig.vcc IsNot Nothing Then
                        With processingNeo.DLLReference.NeoConfig
                            For i1 As Integer = 0 To .vcc.Length - 1
                                ' Each configured VCC address is mapped to an equipment key
                                ' through the master; addresses with no registered equipment give
                                ' Nothing and are skipped.
                                Dim dev As IEquipment = General.Sistema.getEquipment(processingNeo.GetPAZCKeyByAddress(.vcc(i1).addr))
                                ' An empty fsWhichDev result means every device is listed;
                                ' otherwise only the device with that key is listed.
                                If dev IsNot Nothing AndAlso (dev.Key = clsNEOcGUI.frmMain.viewProps.viewPAZClist.fsWhichDev() Or clsNEOcGUI.frmMain.viewProps.viewPAZClist.fsWhichDev() = String.Empty) Then
                                    clsNEOcGUI.frmMain.viewProps.viewPAZClist.pAddPAZCListEntry(dev.Key, dev.Id.ToString, .vcc(i1).addr.ToString, .vcc(i1).zoneId.ToString, .vcc(i1).info)
                                    ' Ids are used as Collection keys, so a repeated Id raises an
                                    ' error and ends in errH.
                                    cDevs.Add(dev.Id.ToString, dev.Id.ToString, Nothing, Nothing)
                                End If
                            Next i1
                        End With
                    End If
                    ' The view receives the ids it was given in this pass.
                    clsNEOcGUI.frmMain.viewProps.viewPAZClist.pDataRefreshed(cDevs)
                    clsNEOcGUI.pHideWaitDialog()
                    cDevs.Clear()
                End If
            End If
        End If
        ' The wait dialog is hidden and the flag cleared on every path except the early reentrancy
        ' exit.
        clsNEOcGUI.pHideWaitDialog()
        fbProcessRunning = False
        Exit Sub
errH:
        clsNEOcGUI.pHideWaitDialog()
        fbProcessRunning = False
    End Sub
 
End Module

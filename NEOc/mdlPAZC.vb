' Connects the main form's PAZC list view to the active NEO controller for its VCC devices. The
' refresh routines start and stop tmrPAZCdataRetrieval, and hAPI_PAZCdataRetrieval rebuilds the
' list from the controller's VCC configuration once that data is current. hGui_PAZCconfig
' validates user input, registers new VCC equipment and writes the configuration to the
' controller. The address and zone routines fill pickers from the same controller configuration.
' The configuration, picker and retrieval routines first check fcCheckNeoMasterAvailable and act
' only on the active controller.
Imports MELDAREL.Device.NEO240EN.MELDAREL_protocol
Imports MELDAREL.Device
Imports MELDAREL.Device.NEO240EN

Module mdlPAZC
		'
		' Refresh PAZC list view
		'

		Friend Sub hGui_PAZCDevsStartRefresh(ByVal waitTxt As String)
				tmrPAZCdataRetrieval.Start()
		End Sub
		Friend Sub hGui_PAZCDevsStopRefresh()
				tmrPAZCdataRetrieval.[Stop]()
		End Sub

		''' <summary>
		''' Handles both adding and editing. When the address is free, a new VCC is created and
		''' registered whatever add says. When the address is taken, add=True is refused as a
		''' duplicate, while add=False sends the new zone and description for the existing device.
		''' fromDevice=True keeps the change local and skips the write to the controller.
		''' updateGui=False skips rebuilding the system views, but the PAZC list is still flagged
		''' for refresh.
		''' </summary>
		Friend Sub hGui_PAZCconfig(ByVal addr As String, ByVal zone As String, ByVal desc As String, ByVal [add] As Boolean, Optional ByVal fromDevice As Boolean = False, Optional updateGui As Boolean = True)
				Dim voReturn As Collection

				' Check if NEOmaster inizialized
				voReturn = fcCheckNeoMasterAvailable()

				' Nothing is validated or changed unless the controller check reports OK;
				' otherwise its result is shown as an error.
				If voReturn("state") = API_RESULT.OK Then
						Dim neoMaster As NEO

						' Replace not allowed characters
						desc = fsValidateStringForNEO(desc)

						' Null and empty addresses both get the not-specified warning, while a
						' non-numeric address is reported as incorrect.
						If addr Is Nothing = True Then
								foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCnoEspecificada, STR_APP_NAME, clsFrmDialog.Image.Warning)
								Exit Sub
						End If
						If addr = String.Empty Then
								foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCnoEspecificada, STR_APP_NAME, clsFrmDialog.Image.Warning)
								Exit Sub
						End If
						' Addresses outside 0 to 255 are rejected here, since the CByte calls below
						' would throw for them; fractions are rounded.
						If IsNumeric(addr) = False OrElse CDbl(addr) < 0 OrElse CDbl(addr) > 255 Then
								foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCincorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning)
								Exit Sub
						End If

						If zone Is Nothing = True Then
								foShowOkDialog(My.Resources.StringResources.ErrorZonaNoEspecificada, STR_APP_NAME, clsFrmDialog.Image.Warning)
								Exit Sub
						End If
						If zone = String.Empty Then
								foShowOkDialog(My.Resources.StringResources.ErrorZonaNoEspecificada, STR_APP_NAME, clsFrmDialog.Image.Warning)
								Exit Sub
						End If
						' The zone is only checked for being numeric; later it goes through CByte
						' and is widened to UShort, so zone "3" is sent as 3.
						If IsNumeric(zone) = False Then
								foShowOkDialog(My.Resources.StringResources.ErrorZonaIncorrecta, STR_APP_NAME, clsFrmDialog.Image.Warning)
								Exit Sub
						End If


						neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
						' The address is converted to a byte to ask the controller whether that
						' PAZC slot is unused; for example, "4" checks slot 4.
						If neoMaster.PAZCdirIsFree(CByte(addr)) = True Then

								Dim dev As IEquipment

								dev = New VCC
								CType(dev, VCC).Address = addr
								CType(dev, VCC).Zone = zone
								CType(dev, VCC).IP = neoMaster.IP
								' The ordinal name is built from the VCC-64 model prefix and the
								' new device's Id.
								dev.Name = General.Sistema.getOrdinalNameEquipment("VCC-64", dev.Id)
								dev.Description = desc
								dev.Model = "VCC-64"
								dev.Linked = neoMaster.Linked
								' The device enters the system inventory first and is then linked
								' on the controller under its key and address, which is how
								' GetPAZCKeyByAddress finds it during list retrieval.
								General.Sistema.addEquipment(dev)

								neoMaster.AddPAZCdevice(dev.Key, CByte(addr))

								dev = Nothing


								If (updateGui) Then
										pSys2GUIviews()
								End If

								' Refresh in order to show changes made
								frmMain.viewProps.viewPAZClist.pNeedDataRefresh()

								' Devices reported by the controller itself are not written back
								' to it.
								If fromDevice = False Then
										voReturn = neoMaster.DLLReference.foSetConfigVCC(CByte(addr), CUShort(CByte(zone)), desc, True)
										pShowErrorDialog(voReturn)
								End If


						Else

								If [add] = True Then
										foShowOkDialog(My.Resources.StringResources.ErrorDireccionVCCocupada, STR_APP_NAME, clsFrmDialog.Image.Warning)
										Exit Sub
								End If

								If fromDevice = False Then

										voReturn = neoMaster.DLLReference.foSetConfigVCC(CByte(addr), CUShort(CByte(zone)), desc, True)
										frmMain.viewProps.viewPAZClist.pNeedDataRefresh()
										pShowErrorDialog(voReturn)
								End If

						End If
				Else
						pShowErrorDialog(voReturn)
				End If

		End Sub

		''' <summary>
		''' Returns as strings the VCC addresses 0 to 7 that no entry in the controller's VCC config
		''' uses; if the controller is unavailable, the array holds only the NA text.
		''' </summary>
		Friend Sub hGui_PAZCrequestFreeAddresses(ByRef freeAddresses As String())
				Dim voReturn As Collection

				voReturn = fcCheckNeoMasterAvailable()

				If voReturn("state") = API_RESULT.OK Then

						Dim addrList As New Collections.ArrayList(New String() {"0", "1", "2", "3", "4", "5", "6", "7"})
						Dim neoMaster As NEO
						Dim neoConfig As sNEO240EN_NEO_CONFIG


						neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

						neoConfig = neoMaster.DLLReference.NeoConfig

						'=============================================================
						' -->> Remove occupied addresses 
						'=============================================================
						If Not neoConfig.vcc Is Nothing Then

								For ndx As Integer = 0 To neoConfig.vcc.Length - 1
										' ArrayList.Remove drops the first matching string and
										' ignores missing ones, so entries at 2 and 5 leave
										' 0,1,3,4,6,7, and an address outside 0-7 changes nothing.
										addrList.Remove(neoConfig.vcc(ndx).addr.ToString)
								Next
						End If

						neoConfig = Nothing

						freeAddresses = DirectCast(addrList.ToArray(GetType(String)), String())

				Else
						ReDim freeAddresses(0)
						freeAddresses(0) = My.Resources.StringResources.NA
				End If

		End Sub

		''' <summary>
		''' Zone choices are numbered from 1 up to the count of zones in the controller config, so
		''' three zones give "1","2","3"; no zones, a missing array or an unavailable controller
		''' give a single NA entry.
		''' </summary>
		Friend Sub hGui_PAZCrequestZones(ByRef zones As String())
				Dim voReturn As Collection

				voReturn = fcCheckNeoMasterAvailable()

				If voReturn("state") = API_RESULT.OK Then


						Dim neoConfig As sNEO240EN_NEO_CONFIG


						neoConfig = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig

						If Not neoConfig.zm.zones Is Nothing Then
								If neoConfig.zm.zones.Length > 0 Then
										ReDim zones(neoConfig.zm.zones.Length - 1)

										For ndx As Integer = 0 To zones.Length - 1
												zones(ndx) = CStr(ndx + 1)
										Next
								Else
										ReDim zones(0)
										zones(0) = My.Resources.StringResources.NA
								End If
						Else
								ReDim zones(0)
								zones(0) = My.Resources.StringResources.NA
						End If

						neoConfig = Nothing
				Else
						ReDim zones(0)
						zones(0) = My.Resources.StringResources.NA
				End If

		End Sub
		Friend Sub hAPI_PAZCdataRetrieval()
				On Error GoTo DefaultErrHandler

				' The static flag keeps its value between calls and makes a call return at once
				' while an earlier one is still running. Both the normal exit and the error
				' handler clear it again.
				Static dataRetrieval As Boolean = False

				If dataRetrieval = True Then RETURN

				dataRetrieval = True

				Dim visible As Collection = Nothing
				Dim voReturn As Collection

				' Check if NEOmaster inizialized
				voReturn = fcCheckNeoMasterAvailable()

				If voReturn("state") = API_RESULT.OK Then

						' Solo si el panel de zonas está siendo visualizado
						If Not frmMain.viewProps.viewPAZClist Is Nothing Then
								' Work is done only while the PAZC list is shown.
								If frmMain.viewProps.viewPAZClist.fbIsVisible Then

										Dim neoMaster As NEO

										' Si estamos editando el listview, refrescar al salir del editor...
										Dim editing As Boolean = frmMain.viewProps.viewPAZClist.fbIsInEditMode

										' While linked and the controller's data is not on date, the
										' list is only flagged and gets rebuilt on a later tick.
										neoMaster = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)


										' Shall we update config ?
										If Not (neoMaster.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.NEO_PAZC_CFG) Or (General.Sistema.SysStatus.SysCtrlLinked = False)) Then

												' Indicate that next time dialog must be refreshed
												frmMain.viewProps.viewPAZClist.pNeedDataRefresh()

										Else
												' Only if list is empty or if it NEOmaster...
												If frmMain.viewProps.viewPAZClist.fbNeedDataRefresh Then
														' ..do refresh
														visible = New Collection

														' Each VCC entry from the controller is mapped back
														' to an inventory device through its address, and
														' entries without a matching device are skipped.
														' When a device filter is set only that key is
														' listed; an empty filter lists all.
														If Not neoMaster.DLLReference.NeoConfig.vcc Is Nothing Then
																With neoMaster.DLLReference.NeoConfig

																		' Added .........
																		For ndx As Integer = 0 To .vcc.Length - 1

																				Dim device As IEquipment

																				device = General.Sistema.getEquipment(neoMaster.GetPAZCKeyByAddress(.vcc(ndx).addr))

																				' If MELDAREL list returns a PAZC that is not in our inventory then drop it
																				If Not device Is Nothing Then

																						If device.Key = frmMain.viewProps.viewPAZClist.fsWhichDev _
																							 Or (frmMain.viewProps.viewPAZClist.fsWhichDev = String.Empty) Then
																								frmMain.viewProps.viewPAZClist.pAddPAZCListEntry(device.Key, device.Id.ToString, .vcc(ndx).addr.ToString, .vcc(ndx).zoneId.ToString, .vcc(ndx).info)
																								' The visible collection is keyed by device Id, so a
																								' repeated Id raises an error and control moves to
																								' the handler below.
																								visible.Add(device.Id.ToString, device.Id.ToString)
																						End If

																				End If


																		Next
																End With

														End If

														'_______________________________________________________________________
														' In order to keep all devices on sort order add all even if not displayed
														'_______________________________________________________________________
														frmMain.viewProps.viewPAZClist.pDataRefreshed(visible)
														pHideWaitDialog()

														visible.Clear()
														visible = Nothing

												End If

										End If

								End If

						End If

				End If

				' Every normal path reaches this point, including those that refreshed nothing, so
				' a pending wait dialog is dismissed.
				pHideWaitDialog()

				dataRetrieval = False
				Exit Sub

DefaultErrHandler:
				' If the rebuild fails, the entries gathered so far are still handed to the list
				' so it finishes the refresh with partial data. The flag is then cleared so the
				' next call can try again.
				If Not visible Is Nothing Then
						Dim built As Collection = visible
						visible = Nothing
						frmMain.viewProps.viewPAZClist.pDataRefreshed(built)
				End If
				pHideWaitDialog()
				dataRetrieval = False
		End Sub

End Module

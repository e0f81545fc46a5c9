' Validates zone-group configurations and sends them to the device, and refills the zone-group
' list view from the device's current configuration. hGui_ZoneGroupsSetConfig runs
' fbCheckErrorsInZoneGroups, which validates and encodes the groups through the device library and
' reports error text, offending ids and sizes back to the editor form before any write.
' hGui_ZoneGroupsStartRefresh shows a wait dialog and starts tmrNEOZoneGroups, and
' hGui_ZoneGroupsStopRefresh stops it. hAPI_ZoneGroupsDataRetrieval holds mutProcessingOther while
' it reads the configuration, and hides the wait dialog and releases the mutex on both normal and
' error exit.
Imports MELDAREL.Device.NEO240EN

Module mdlZoneGroups
    Friend _groupFilesDir As String = mdlProjectManagement.DEFAULT_APP_FILES_FULLPATH

    Friend Sub hGui_ZoneGroupsStartRefresh(ByVal waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, mdlOEM.STR_APP_NAME)
        tmrNEOZoneGroups.Start()
    End Sub

    Friend Sub hGui_ZoneGroupsStopRefresh()
        tmrNEOZoneGroups.Stop()
    End Sub
    ''' <summary>
    ''' With justCheck True the groups are only validated and the editor's error markers and size
    ''' figures updated: nothing is written, no dialog appears for invalid input, and the editor
    ''' stays open. Otherwise valid groups are written with foSetGroupsConfig and, on success, the
    ''' editor is closed and the list flagged to reload.
    ''' </summary>
    Friend Sub hGui_ZoneGroupsSetConfig(ByVal zoneGroups() As MELDAREL.Device.NEO240EN.stGROUP_CONFIG, Optional ByVal justCheck As Boolean = False)
        Dim lRet As Collection = fcCheckNeoMasterAvailable()
        ' When the master device check fails nothing is validated or written; its result
        ' collection goes straight to the error dialog.
        If lRet("state") = API_RESULT.OK Then
            Dim myNeo As NEO
            myNeo = General.Sistema.getEquipmentNEO
            Dim errTxt As String = String.Empty
            Dim grpIds() As UInt16 = {}
            Dim cfgSize, totalSize As Int16
            If fbCheckErrorsInZoneGroups(zoneGroups, errTxt, grpIds, cfgSize, totalSize) Then
                ' cfgSize and totalSize come back from the encoding step, so the editor can show
                ' the sizes even when the configuration is valid.
                clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.frmZoneGroupsEditor.pClearZoneGroupsErrors(cfgSize, totalSize)
                If Not justCheck Then
                    lRet = myNeo.DLLReference.foSetGroupsConfig(zoneGroups)
                    ' A failed write leaves the editor open with the user's edits.
                    If lRet("state") <> NEO_RESULT.OK Then
                        pShowErrorDialog(lRet)
                    Else
                        clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pCloseZoneGroupsEditor()
                        clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pNeedDataRefresh()
                    End If
                End If
            Else
                clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.frmZoneGroupsEditor.pNotifyZoneGroupsErrors(errTxt, grpIds, cfgSize, totalSize)
                If Not justCheck Then clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorGruposConfiguraciónNoValida, mdlOEM.STR_APP_NAME, clsFrmDialog.Image.Warning)
            End If
        Else
            pShowErrorDialog(lRet)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when validation passes, encoding succeeds and both size limits hold.
    ''' errIds is filled by the validator and emptied on success. cfgSize and totalSize are -1 when
    ''' validation or encoding fails; otherwise totalSize is the encoded byte count.
    ''' </summary>
    Private Function fbCheckErrorsInZoneGroups(ByVal grps() As MELDAREL.Device.NEO240EN.stGROUP_CONFIG, ByRef errTxt As String, ByRef errIds() As UInt16, ByRef cfgSize As Int16, ByRef totalSize As Int16) As Boolean
        Dim ret As Boolean = True
        Dim valRes As MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS
        Dim grpsCfg() As Byte = {}

        ret = MELDAREL.Device.NEO240EN.fbValidateGroupsConfig(grps, valRes, errIds)
        If ret Then
            errIds = {}
            If Not MELDAREL.Device.NEO240EN.fbEncodeGroupsConfiguration(grps, grpsCfg, cfgSize) Then
                totalSize = -1
                cfgSize = -1
                errTxt = My.Resources.StringResources.ErrorGruposCodificacionFallida
                ret = False
            ElseIf grpsCfg.Length > MAX_GROUP_CONFIG_SIZE Then
                totalSize = grpsCfg.Length
                errTxt = My.Resources.StringResources.ErrorGruposTamañoMaximoTotal
                ret = False
            ElseIf cfgSize > MELDAREL.Device.NEO240EN.WRITEABLE_CB_CAPACITY Then
                totalSize = grpsCfg.Length
                errTxt = My.Resources.StringResources.ErrorGruposTamañoMaximoConfiguracion
                ret = False
            Else
                totalSize = grpsCfg.Length
            End If
        Else
            cfgSize = -1
            totalSize = -1
            ' Several validator results share a message: eItemInvalidError and eZoneRepeatedError
            ' give the same text, as do both circular-dependency results. An unlisted result
            ' leaves errTxt empty while the function still returns False.
            Select Case valRes
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eIdError
                    errTxt = My.Resources.StringResources.ErrorGruposIdentificadoresNoValidos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eRepeatedIdError
                    errTxt = My.Resources.StringResources.ErrorGruposIdentificadoresDuplicados
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eItemInvalidError
                    errTxt = My.Resources.StringResources.ErrorGruposSeleccionConIdentificadoresNoValidos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eCircularDependError
                    errTxt = My.Resources.StringResources.ErrorGruposDependenciaCíclica
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eZoneRepeatedError
                    errTxt = My.Resources.StringResources.ErrorGruposSeleccionConIdentificadoresNoValidos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eIncludeAllGroupIdError
                    errTxt = My.Resources.StringResources.ErrorGruposReferenciaIdirectaATodosLosGrupos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eIncludeAllZonesIdError
                    errTxt = My.Resources.StringResources.ErrorGruposReferenciaIndirectaATodasLasZonas
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eCircularDependYouError
                    errTxt = My.Resources.StringResources.ErrorGruposDependenciaCíclica
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.eRecursivityLevelExceededError
                    errTxt = My.Resources.StringResources.ErrorGruposMaximoNivelAnidamiento
                Case Else
                    errTxt = String.Empty
            End Select
        End If
        Return ret
    End Function

    Friend Sub hAPI_ZoneGroupsDataRetrieval()
        On Error GoTo errHandle
        ' Waits at most 100 ms for mutProcessingOther; if the mutex is busy the call does nothing,
        ' and does not even hide the wait dialog.
        If mutProcessingOther.WaitOne(100) Then
            If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
                ' Work is skipped unless the master device is available and the zone-group list
                ' exists and is visible.
                If clsNEOcGUI.frmMain.viewProps.viewZoneGroupList IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.fbIsVisible Then
                    Dim eq As NEO = General.Sistema.getEquipmentNEO

                    If eq IsNot Nothing Then
                        ' Cheking for changes on Groups
                        eq.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ZONE_GROUPS)

                        ' When neoUpdateOther is set, this call only flags the list and clears the
                        ' flag; the reload itself is left to a later call that finds
                        ' fbNeedDataRefresh set.
                        If neoUpdateOther Then
                            clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pNeedDataRefresh()
                            neoUpdateOther = False
                        ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.fbNeedDataRefresh Then
                            Dim objIds As New Collection
                            Dim id As String = String.Empty
                            Dim type_str As String = String.Empty
                            Dim items_str As String = String.Empty
                            Dim desc As String = String.Empty
                            Dim level As String = String.Empty

                            With eq.DLLReference.NeoConfig.zm
                                If .groups IsNot Nothing Then
                                    For i As Integer = 0 To .groups.Length - 1
                                        id = .groups(i).id.ToString
                                        type_str = fsGetZoneGroupTypeStringName(.groups(i).type)
                                        ' Item ids are joined as text, e.g. ids 3, 7 and 12 become
                                        ' "3, 7, 12"; a group without an item list gets an empty
                                        ' column.
                                        If .groups(i).itemIdList IsNot Nothing Then items_str = String.Join(", ", .groups(i).itemIdList) Else items_str = String.Empty
                                        desc = .groups(i).desc
                                        level = .groups(i).recursivityLevel.ToString
                                        clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pAddListEntry(id, type_str, items_str, desc, level, False, True)
                                        ' Ids are used as collection keys, so a repeated group id
                                        ' raises an error that jumps to errHandle.
                                        objIds.Add(id, id)
                                    Next
                                End If

                            End With
                            ' objIds holds every id added in this pass and is handed to the view
                            ' through pDataRefreshed.
                            clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pDataRefreshed(objIds)
                            clsNEOcGUI.pHideWaitDialog()
                            objIds.Clear()
                            objIds = Nothing
                        End If
                    End If
                End If
            End If

            ' Reached on every normal path once the mutex is held, so the dialog shown by
            ' hGui_ZoneGroupsStartRefresh is hidden even when no reload happened.
            clsNEOcGUI.pHideWaitDialog()
            mutProcessingOther.ReleaseMutex()
        End If
        Exit Sub
' Error path: hides the wait dialog and releases the mutex taken by this call so later calls can
' acquire it.
errHandle:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub

    Friend Function fsGetZoneGroupTypeStringName(ByVal type As MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES) As String
        ' Indexes COMBO_ZONE_GROUP_TYPES by the enum's numeric value, so each type's name is
        ' whatever entry sits at that position.
        Return COMBO_ZONE_GROUP_TYPES(type)
    End Function
End Module

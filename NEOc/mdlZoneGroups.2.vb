' Saves and displays the zone-group configuration of the NEO master device.
' hGui_ZoneGroupsSetConfig first confirms that the master is available. It then checks the groups
' with fbCheckErrorsInZoneGroups, which covers both library validation and encoded size limits,
' and either sends the errors to the editor or writes the groups to the device and marks the list
' for reloading. hAPI_ZoneGroupsDataRetrieval rebuilds the visible group list from the device's
' stored configuration under the mutProcessingOther mutex. hGui_ZoneGroupsStartRefresh shows a
' wait dialog and starts tmrNEOZoneGroups, and the retrieval routine hides that dialog on each of
' its exits after taking the mutex.
Option Strict Off
Option Explicit On
Option Infer Off

Imports System.Text

Friend Module mdlZoneGroups

#Region "Variables a nivel de módulo"
    ''' <summary>
    ''' Starts as DEFAULT_APP_FILES_FULLPATH and, being Friend, can be reassigned anywhere in the
    ''' assembly.
    ''' </summary>
    Friend _groupFilesDir As String = DEFAULT_APP_FILES_FULLPATH
#End Region

#Region "Gestión del temporizador de refresco de datos"
    'inicio refresco temporizador
    Friend Sub hGui_ZoneGroupsStartRefresh(ByVal waitTxt As String)

        'activo el timer de refresco y salgo
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        ' The wait dialog opened here is closed by hAPI_ZoneGroupsDataRetrieval, not by this
        ' routine.
        tmrNEOZoneGroups.Start()

    End Sub

    'fin refresco temporizador
    Friend Sub hGui_ZoneGroupsStopRefresh()
        tmrNEOZoneGroups.Stop()
    End Sub
#End Region

    'APIs
#Region "Guardar configuración grupos"

    ''' <summary>
    ''' With justCheck True, the editor still gets its errors cleared or flagged, but nothing is
    ''' sent to the device, the editor stays open, and no invalid-configuration dialog appears.
    ''' </summary>
    Friend Sub hGui_ZoneGroupsSetConfig(ByVal zoneGroups() As MELDAREL.Device.NEO240EN.stGROUP_CONFIG, Optional ByVal justCheck As Boolean = False)

        Dim result As Collection
        result = fcCheckNeoMasterAvailable()

        Dim genericError As String = String.Empty
        Dim itemList() As UShort = New UShort() {}
        Dim config, total As Short

        ' The "state" item of the returned collection must be API_RESULT.OK; otherwise that result
        ' is shown as an error and the groups are not validated.
        If result.Item("state") = API_RESULT.OK Then

            Dim neoM As NEO = General.Sistema.getEquipmentNEO
            ' config and total come back as the encoded configuration and total sizes, or -1 when
            ' unknown, so the editor can display them either way.
            If fbCheckErrorsInZoneGroups(zoneGroups, genericError, itemList, config, total) Then

                'no errors, send zone groups from 1 to N to NEOProx.dll
                clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.frmZoneGroupsEditor.pClearZoneGroupsErrors(config, total)

                If Not justCheck Then
                    result = neoM.DLLReference.foSetGroupsConfig(zoneGroups)
                    ' The device call reports success as state 1; on failure the editor stays open
                    ' with the user's edits.
                    If result.Item("state") <> 1 Then
                        pShowErrorDialog(result)
                        Exit Sub
                    End If
                    ' Marking the list as needing refresh makes the next retrieval cycle reload
                    ' the groups just written.
                    clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pCloseZoneGroupsEditor()
                    clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pNeedDataRefresh()

                End If

            Else
                clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.frmZoneGroupsEditor.pNotifyZoneGroupsErrors(genericError, itemList, config, total)
                If Not justCheck Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorGruposConfiguraciónNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning)

                End If
            End If
        Else
            pShowErrorDialog(result)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Returns True only if the library validation passes and the encoded form fits: at most 4000
    ''' bytes in total and a configuration part (cfgSize) of at most 1024. The total limit is tested
    ''' first, so only one size message is given. For example, 4100 encoded bytes gives totalSize
    ''' 4100 with the total-size message, while 3000 bytes with cfgSize 1100 gives totalSize 3000
    ''' with the configuration-size message.
    ''' </summary>
    Private Function fbCheckErrorsInZoneGroups(ByVal grps() As MELDAREL.Device.NEO240EN.stGROUP_CONFIG, ByRef errTxt As String, ByRef errIds() As UInt16, ByRef cfgSize As Short, ByRef totalSize As Short) As Boolean

        Dim result As New Boolean
        result = True
        Dim validationResult As New MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS
        Dim encodedCfg() As Byte = New Byte() {}

        ' The validator fills validationResult with the failure kind and errIds with the offending
        ' item IDs, which are passed on to the editor.
        result = MELDAREL.Device.NEO240EN.fbValidateGroupsConfig(grps, validationResult, errIds)
        If result Then

            'check size after encoding
            errIds = New UInt16() {}
            ' errIds is emptied just above because size and encoding failures point at no item; an
            ' encoding failure sets both sizes to -1.
            If Not MELDAREL.Device.NEO240EN.fbEncodeGroupsConfiguration(grps, encodedCfg, cfgSize) Then
                totalSize = CShort(-1)
                cfgSize = CShort(-1)
                errTxt = My.Resources.StringResources.ErrorGruposCodificacionFallida
                result = False
            ElseIf encodedCfg.Length > 4000 Then
                totalSize = CShort(encodedCfg.Length)
                errTxt = My.Resources.StringResources.ErrorGruposTamañoMaximoTotal
                result = False
            ElseIf cfgSize > 1024 Then
                totalSize = CShort(encodedCfg.Length)
                errTxt = My.Resources.StringResources.ErrorGruposTamañoMaximoConfiguracion
                result = False
            Else
                totalSize = CShort(encodedCfg.Length)
            End If
        Else
            cfgSize = CShort(-1)
            totalSize = CShort(-1)
            ' Two codes share the invalid-selection message and two share the cyclic-dependence
            ' message; an unrecognised code leaves an empty message while still returning False.
            Select Case validationResult
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUP_WITH_INVALID_IDs
                    errTxt = My.Resources.StringResources.ErrorGruposIdentificadoresNoValidos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUPS_DUPLICATED_IDs
                    errTxt = My.Resources.StringResources.ErrorGruposIdentificadoresDuplicados
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUPS_SELECTION_INVALID
                    errTxt = My.Resources.StringResources.ErrorGruposSeleccionConIdentificadoresNoValidos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUPS_CYCLIC_DEPENDENCE
                    errTxt = My.Resources.StringResources.ErrorGruposDependenciaCíclica
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUPS_FILTERED_JUST_BY_ZONE_PROPERTY_IDs
                    errTxt = My.Resources.StringResources.ErrorGruposSeleccionConIdentificadoresNoValidos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUPS_FILTERED_BY_ALL_DEVICES
                    errTxt = My.Resources.StringResources.ErrorGruposReferenciaIdirectaATodosLosGrupos
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUPS_FILTERED_SPEC_ZONES_BY_A_GME
                    errTxt = My.Resources.StringResources.ErrorGruposReferenciaIndirectaATodasLasZonas
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUPS_FILTERED_CIRCULAR_DEPENDENCE
                    errTxt = My.Resources.StringResources.ErrorGruposDependenciaCíclica
                Case MELDAREL.Device.NEO240EN.GROUP_CONFIG_VALIDATION_RESULTS.GROUP_INVALID_RECURSIVITY_LEVEL
                    errTxt = My.Resources.StringResources.ErrorGruposMaximoNivelAnidamiento
                Case Else
                    errTxt = String.Empty
            End Select
        End If

        Return result

    End Function


#End Region

#Region "Recarga de datos"

    ''' <summary>
    ''' Skips the cycle entirely if mutProcessingOther cannot be taken within 100 ms. Once the mutex
    ''' is taken, both the normal exit and the error handler hide the wait dialog and release it
    ''' exactly once.
    ''' </summary>
    Friend Sub hAPI_ZoneGroupsDataRetrieval()

        On Error GoTo error_handler

        If Not mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If

        If fcCheckNeoMasterAvailable.Item("state") = API_RESULT.OK AndAlso clsNEOcGUI.frmMain.viewProps.viewZoneGroupList IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.fbIsVisible Then
            Dim neoM As NEO = General.Sistema.getEquipmentNEO
            If neoM IsNot Nothing Then

                Dim dv As Integer = neoM.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.DEVICE_GROUPS)

                'check if refresh is forced (refresh ordered since last data cycle) if zone groups are visible
                If neoUpdateOther Then

                    ' A pending neoUpdateOther only marks the list as stale and clears the flag;
                    ' the reload itself happens on a later cycle, when fbNeedDataRefresh is true.
                    clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pNeedDataRefresh()
                    neoUpdateOther = False

                ElseIf clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.fbNeedDataRefresh Then

                    'clear obsolete entries
                    Dim gotList As New Collection ' Etiquetas obtenidas en esta actualización

                    'get fresh outputs
                    Dim val As String = String.Empty
                    Dim type As String = String.Empty
                    Dim items As String = String.Empty
                    Dim desc As String = String.Empty
                    Dim rlevel As String = String.Empty


                    ' Each group becomes one list entry: id, type display name, item IDs joined as
                    ' "3, 7" (empty when the list is Nothing), description, and recursion level.
                    With neoM.DLLReference.NeoConfig.zm

                        If .groups Is Nothing = False Then

                            For i As Integer = 0 To .groups.Length - 1

                                val = .groups(i).id.ToString
                                type = fsGetZoneGroupTypeStringName(.groups(i).type)
                                items = String.Empty
                                If .groups(i).itemIdList Is Nothing = False Then items = String.Join(", ", .groups(i).itemIdList)
                                desc = .groups(i).desc
                                rlevel = .groups(i).recursivityLevel.ToString
                                clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pAddListEntry(val, type, items, desc, rlevel, update:=False, add:=True)

                                ' The id is also the Collection key, so a repeated id raises an
                                ' error, which jumps to error_handler before pDataRefreshed runs.
                                gotList.Add(val, val) ' Etiqueta válida recibida, se añade a la lista de entradas de la respuesta
                            Next
                        End If

                    End With

                    ' Hands the view the IDs received in this cycle.
                    clsNEOcGUI.frmMain.viewProps.viewZoneGroupList.pDataRefreshed(gotList)

                    clsNEOcGUI.pHideWaitDialog()

                    gotList.Clear()


                End If
            End If
        End If

        ' Repeating the hide here covers the paths that skip the reload branch.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub

error_handler:
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

    End Sub

    Friend Function fsGetZoneGroupTypeStringName(ByVal type As MELDAREL.Device.NEO240EN.ZM_GROUP_TYPES) As String

        Dim result As String

        result = String.Empty

        ' The enum's numeric value is used directly as the index into COMBO_ZONE_GROUP_TYPES, so a
        ' value outside that array's bounds throws.
        Return COMBO_ZONE_GROUP_TYPES(type)

    End Function
#End Region

End Module

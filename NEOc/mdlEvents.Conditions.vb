' Handles the GUI's condition and action list requests against the active NEO controller: adding a
' condition, checking and saving a condition expression, and deleting selected conditions or
' actions. Each handler gets the controller through General.Sistema.getEquipmentNEO, first checks
' fcCheckNeoMasterAvailable, then calls a DLLReference method whose Collection result carries a
' "state" entry that decides whether the list view is marked for refresh and is passed to
' pShowErrorDialog. The two delete handlers run under mutexProcessingEvents, and each of their
' early Exit Sub paths releases it first. They sort the selected IDs into deletable and rejected
' groups, then either clear everything in one call or delete one ID at a time.
Imports MELDAREL.Device

Imports System.IO

Partial Module mdlEvents

#Region "Private const events"

#End Region

#Region "Class events"

    'Mutex for processing the events list

    'Flag to allow set readonly events

#End Region

#Region "Public functions for window events list"

    ''' <summary>
    ''' Add a new condition 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub hGui_EventsAddCondition(ByVal expr As String, ByVal name As String, ByVal desc As String)

        ' With On Error Resume Next, a failing statement does not raise; execution carries on with
        ' the next statement.
        On Error Resume Next

        Dim oRequest As Collection = fcCheckNeoMasterAvailable()
        ' When the master is not available the sub returns without showing anything.
        If oRequest.Item("state") = API_RESULT.OK Then

            ' Only the name and description pass through fsValidateStringForNEO; the expression is
            ' sent as given.
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            Dim oResult As Collection = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetAddCondition(expr, name, desc, True)

            ' The condition list is marked for refresh whatever state oResult holds;
            ' pShowErrorDialog then receives the result.
            clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
            pShowErrorDialog(oResult, "")

        End If

    End Sub

    ''' <summary>
    ''' Delete the condition IDs in the array
    ''' </summary>
    ''' <param name="ids">Array with NEO event IDs array</param>
    ''' <remarks></remarks>
    Friend Sub hGui_EventsDeleteCondition(ids() As String)

        On Error Resume Next

        ' If the shared mutex is not obtained within cEVENTS_MUTEX_TIMEOUT, nothing is done and no
        ' message is shown.
        If mutexProcessingEvents.WaitOne(cEVENTS_MUTEX_TIMEOUT) Then

            Dim oRequest As Collection = fcCheckNeoMasterAvailable()
            ' Starts as No, so deletion runs only after the result is set to Yes further down.
            Dim oDialogResult As DialogResult = DialogResult.No

            ' Both arrays start empty and grow one element per ID: free conditions go here, and
            ' conditions reported in use go in MyCondInUse.
            Dim MyCondEnabled() As Byte = {}
            Dim MyCondInUse() As Byte = {}

            'Check if NEO master is available
            If oRequest.Item("state") = API_RESULT.OK Then

                Dim oNeo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                'Stop any action if file transfer is sending
                If oNeo.DLLReference.FileTransferStatus.sending = True _
                    Or Not oNeo.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ALL) Then
                    ' Exit Sub skips the release at the end, so each early exit releases the mutex
                    ' itself; otherwise later calls would wait out the timeout. This case returns
                    ' silently.
                    mutexProcessingEvents.ReleaseMutex()
                    Exit Sub
                End If

                'DefSys_WorkingMode: Offline
                If General.Sistema.WorkMode = Sys.WorkingMode.Offline And Not oNeo.DLLReference.Connected Then
                    mutexProcessingEvents.ReleaseMutex()
                    ' The mutex is released before the modal dialog, so it is not held while the
                    ' user reads the warning.
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoConexion, STR_APP_NAME,
                                             clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                'DefSys_WorkingMode: Online Or DefSys_WorkingMode = Sys.WorkingMode.Offline
                If General.Sistema.SysStatus.SysEmg Then
                    mutexProcessingEvents.ReleaseMutex()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME,
                                             clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                'Check conditions assigned to event
                For i As Integer = 0 To ids.Length - 1
                    ' IDs arrive as strings and are converted with CByte, so they must fit 0 to
                    ' 255.
                    If fbConditionInUse(CByte(ids(i))) Then
                        ' ReDim to the old length adds one slot: with 2 elements, ReDim Preserve
                        ' (2) gives 3 elements, and index 2 receives the ID.
                        ReDim Preserve MyCondInUse(MyCondInUse.Length)
                        MyCondInUse(MyCondInUse.Length - 1) = CByte(ids(i))
                    Else
                        ReDim Preserve MyCondEnabled(MyCondEnabled.Length)
                        MyCondEnabled(MyCondEnabled.Length - 1) = CByte(ids(i))
                    End If
                Next

                ' If every selected condition is in use, nothing is deleted and only a warning is
                ' shown.
                If MyCondEnabled.Length = 0 Then

                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoEventosNoSePuedenBorrarElementosSeleccionados, STR_APP_NAME,
                                             clsFrmDialog.Image.Warning, "", False)

                ElseIf MyCondEnabled.Length = oNeo.DLLReference.NeoConfig.events.cCount Then

                    ' When the number of free selected IDs equals cCount, one clear-all call
                    ' replaces per-ID deletes; for example, 5 configured conditions with all 5
                    ' selected and free. Only counts are compared.
                    oRequest = oNeo.DLLReference.foSetClearAllConditions()
                    If oRequest.Item("state") = NEO240EN.NEO_RESULT.OK Then
                        clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                    End If
                    pShowErrorDialog(oRequest, "")

                Else

                    ' Sorting and then reversing orders the IDs from highest to lowest, so {3, 7,
                    ' 5} is deleted as 7, 5, 3.
                    Array.Sort(MyCondEnabled)
                    Array.Reverse(MyCondEnabled)
                    ' In-use IDs are sorted ascending only to list them in the warning.
                    Array.Sort(MyCondInUse)

                    If MyCondInUse.Length > 0 Then
                        ' String.Join lists the in-use IDs, for example "2, 4", and the user
                        ' chooses whether to delete the remaining ones.
                        oDialogResult = clsNEOcGUI.foShowYesNoDialog(My.Resources.StringResources.AvisoEventosCondicionesEnUso & vbNewLine _
                                            & String.Join(", ", MyCondInUse) & vbNewLine _
                                            & My.Resources.StringResources.AvisoEventosEliminarRestantes,
                                            STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False)
                    Else
                        ' With nothing in use, deletion proceeds without asking.
                        oDialogResult = DialogResult.Yes
                    End If

                    If oDialogResult = DialogResult.Yes Then
                        For i As Integer = 0 To MyCondEnabled.Length - 1
                            ' Deletes one ID per call. The first failure shows its error and stops
                            ' the loop, so the remaining IDs stay, while those already deleted
                            ' stay deleted.
                            oRequest = oNeo.DLLReference.foSetClearCondition(MyCondEnabled(i))
                            If oRequest.Item("state") = NEO240EN.NEO_RESULT.OK Then
                                clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                            Else
                                pShowErrorDialog(oRequest, "")
                                Exit For
                            End If
                        Next
                    End If

                End If

            End If

            ' Reached only after WaitOne succeeded and no early exit was taken.
            mutexProcessingEvents.ReleaseMutex()

        End If

    End Sub

    ''' <summary>
    ''' Checks a condition expression and then either hands it to the editor for a new condition or
    ''' saves it to an existing one. There is no On Error Resume Next here, and an unavailable
    ''' master shows its error dialog.
    ''' </summary>
    Friend Sub hGui_EventsConditionExpression(id As String, expr As String, name As String, desc As String)

        Dim oResult As Collection = Nothing
        oResult = fcCheckNeoMasterAvailable()

        If oResult.Item("state") <> API_RESULT.OK Then
            pShowErrorDialog(oResult, "")
            Exit Sub
        End If

        ' The controller validates the expression before anything is stored; an invalid one only
        ' shows an information dialog.
        If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fCheckValidCondition(expr, False) Then

            ' ID 0 means the condition is not on the controller yet: the expression only goes to
            ' the condition list view and the editor closes, with nothing sent to the controller.
            If CByte(id) = 0 Then

                'New condition expression
                clsNEOcGUI.frmMain.viewProps.viewConditionList.pUpdateNewConditionExpression(expr)
                If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbConditionEditorIsVisible Then
                    clsNEOcGUI.frmMain.viewProps.viewConditionList.frmConditionEditor.pCloseWindow()
                End If

            Else

                name = fsValidateStringForNEO(name)
                desc = fsValidateStringForNEO(desc)

                ' Existing IDs are edited in place, with the name and description passed through
                ' the same validation as in add.
                oResult = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foSetEditCondition(CByte(id), expr, name, desc, True)
                ' Refresh and closing the editor happen only on OK, so on failure the editor stays
                ' open; pShowErrorDialog receives every result.
                If oResult.Item("state") = NEO240EN.NEO_RESULT.OK Then
                    clsNEOcGUI.frmMain.viewProps.viewConditionList.pNeedDataRefresh(False)
                    If clsNEOcGUI.frmMain.viewProps.viewConditionList.fbConditionEditorIsVisible Then
                        clsNEOcGUI.frmMain.viewProps.viewConditionList.frmConditionEditor.pCloseWindow()
                    End If
                End If
                pShowErrorDialog(oResult, "")

            End If

        Else

            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorExpresionNoValida, STR_APP_NAME,
                                             clsFrmDialog.Image.Information, "", False)

        End If

    End Sub

    ''' <summary>
    ''' Delete the action IDs in the array
    ''' </summary>
    ''' <param name="ids">Array with NEO action IDs array</param>
    ''' <remarks></remarks>
    Friend Sub hGui_EventsDeleteAction(ids() As String)

        ' Same mutex, availability and state checks as condition deletion, but actions are sorted
        ' into three groups.
        On Error Resume Next

        If mutexProcessingEvents.WaitOne(cEVENTS_MUTEX_TIMEOUT) Then

            Dim oRequest As Collection = fcCheckNeoMasterAvailable()
            Dim oDialogResult As DialogResult = DialogResult.No

            Dim MyActEnabled() As Byte = {}
            Dim MyActInUse() As Byte = {}
            ' Holds IDs rejected by fCheckValidAction while bVAevents is False.
            Dim MyActIsVA() As Byte = {}

            'Check if NEO master is available
            If oRequest.Item("state") = API_RESULT.OK Then

                Dim oNeo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)

                'Stop any action if file transfer is sending
                If oNeo.DLLReference.FileTransferStatus.sending = True _
                    Or Not oNeo.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ALL) Then
                    mutexProcessingEvents.ReleaseMutex()
                    Exit Sub
                End If

                'DefSys_WorkingMode: Offline
                If General.Sistema.WorkMode = Sys.WorkingMode.Offline And Not oNeo.DLLReference.Connected Then
                    mutexProcessingEvents.ReleaseMutex()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorControladorSistemaNoConexion, STR_APP_NAME,
                                             clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                'DefSys_WorkingMode: Online Or DefSys_WorkingMode = Sys.WorkingMode.Offline
                If General.Sistema.SysStatus.SysEmg Then
                    mutexProcessingEvents.ReleaseMutex()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorOperaciónNoPermitidaEnEMG, STR_APP_NAME,
                                             clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                'Check actions assigned to event
                For i As Integer = 0 To ids.Length - 1
                    ' This test comes before the in-use test, so a rejected ID is reported as VA
                    ' even if it is also in use. VB's And does not short-circuit, so
                    ' fCheckValidAction is called even when bVAevents is True.
                    If Not bVAevents And Not oNeo.DLLReference.fCheckValidAction(CUShort(ids(i)), False) Then
                        ReDim Preserve MyActIsVA(MyActIsVA.Length)
                        MyActIsVA(MyActIsVA.Length - 1) = CByte(ids(i))
                    ElseIf fbActionInUse(CByte(ids(i))) Then
                        ReDim Preserve MyActInUse(MyActInUse.Length)
                        MyActInUse(MyActInUse.Length - 1) = CByte(ids(i))
                    Else
                        ReDim Preserve MyActEnabled(MyActEnabled.Length)
                        MyActEnabled(MyActEnabled.Length - 1) = CByte(ids(i))
                    End If
                Next

                ' Nothing is deleted when no selected action passed both tests.
                If MyActEnabled.Length = 0 Then

                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.AvisoEventosNoSePuedenBorrarElementosSeleccionados, STR_APP_NAME,
                                             clsFrmDialog.Image.Warning, "", False)

                ElseIf MyActEnabled.Length = oNeo.DLLReference.NeoConfig.events.aCount Then

                    ' Same count-based shortcut as for conditions, compared against aCount.
                    oRequest = oNeo.DLLReference.foSetClearAllActions()
                    If oRequest.Item("state") = NEO240EN.NEO_RESULT.OK Then
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                    End If
                    pShowErrorDialog(oRequest, "")

                Else

                    ' The message collects up to two parts; if it stays empty, no ID was rejected.
                    Dim MyMsg As String = String.Empty

                    Array.Sort(MyActEnabled)
                    Array.Reverse(MyActEnabled)
                    Array.Sort(MyActInUse)

                    If MyActIsVA.Length > 0 Then
                        MyMsg = My.Resources.StringResources.AvisoEventosAccionesSonVA & vbNewLine _
                                & String.Join(", ", MyActIsVA) & vbNewLine
                    End If

                    If MyActInUse.Length > 0 Then
                        MyMsg = MyMsg _
                                & My.Resources.StringResources.AvisoEventosAccionesEnUso & vbNewLine _
                                & String.Join(", ", MyActInUse) & vbNewLine
                    End If

                    ' For example, with ID 3 rejected as VA, 5 in use and 8 free, the message
                    ' lists 3 and then 5 and asks whether to delete the rest; here the rest is
                    ' only 8.
                    If MyMsg <> String.Empty Then
                        oDialogResult = clsNEOcGUI.foShowYesNoDialog(MyMsg & vbNewLine _
                                                & My.Resources.StringResources.AvisoEventosEliminarRestantes,
                                                STR_APP_NAME, clsFrmDialog.Image.Warning, "", False, False, "", False)
                    Else
                        oDialogResult = DialogResult.Yes
                    End If

                    If oDialogResult = DialogResult.Yes Then
                        For i As Integer = 0 To MyActEnabled.Length - 1
                            ' Deletes actions from highest ID to lowest and stops at the first
                            ' failure, as in condition deletion.
                            oRequest = oNeo.DLLReference.foSetClearAction(MyActEnabled(i))
                            If oRequest.Item("state") = NEO240EN.NEO_RESULT.OK Then
                                clsNEOcGUI.frmMain.viewProps.viewActionList.pNeedDataRefresh(False)
                            Else
                                pShowErrorDialog(oRequest, "")
                                Exit For
                            End If
                        Next
                    End If

                End If

            End If

            ' Final release, matching the successful WaitOne.
            mutexProcessingEvents.ReleaseMutex()

        End If

    End Sub

#End Region


End Module

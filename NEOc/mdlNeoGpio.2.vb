''' <summary>
''' Keeps the GPIO pin list of a NEO device in step with the GUI. The edit handler sends a new
''' direction for one pin to the selected NEO240 and marks the list view as stale. The retrieval
''' handler checks the stale flag. It runs under the `mutProcessingOther` mutex and rebuilds the
''' visible list from the device's cached pin configuration. The `neoUpdateOther` flag and the
''' view's refresh flag pass work from other code into later retrieval passes.
''' </summary>
Module mdlNeoGpio

    Friend Sub hGui_GpioEditFunction(ByVal id As String, ByVal func As String)
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            Dim uneo As NEOc.NEO = CType(General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.NEO240), NEOc.NEO)
            ' Direction 1 means input and 0 means output. Any other `func` text keeps the default
            ' of 1.
            Dim dirct As Byte = 1

            If func = My.Resources.StringResources.Entrada Then
                dirct = 1
            ElseIf func = My.Resources.StringResources.Salida Then
                dirct = 0
            End If

            ' The call's result is passed to the error dialog. Marking the list stale makes the
            ' next retrieval pass redraw it with the new direction.
            pShowErrorDialog(uneo.DLLReference.foSetGPIOPinConfig(id, dirct, 0, False), "")
            clsNEOcGUI.frmMain.viewProps.viewGpioList.pNeedDataRefresh()

        End If
    End Sub

    Friend Sub hAPI_NEOGpioDataRetrieval()
        On Error GoTo exErr

        ' Waits up to 100 ms for the shared mutex. If the wait fails, this pass is dropped and the
        ' mutex is not released, because it was never taken.
        If Not mutProcessingOther.WaitOne(100) Then
            Exit Sub
        End If
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then

            If (Not (clsNEOcGUI.frmMain.viewProps.viewGpioList Is Nothing)) AndAlso (clsNEOcGUI.frmMain.viewProps.viewGpioList.fbIsVisible) Then

                ' This branch only marks the list stale. The rebuild itself happens on a later
                ' call, because the rebuild sits in the ElseIf.
                If neoUpdateOther Then

                    clsNEOcGUI.frmMain.viewProps.viewGpioList.pNeedDataRefresh()
                    neoUpdateOther = False
                ElseIf clsNEOcGUI.frmMain.viewProps.viewGpioList.fbNeedDataRefresh() Then

                    Dim listNeo2 As New Collection
                    Dim showEQKey As String = clsNEOcGUI.frmMain.viewProps.viewGpioList.fsGetShowItemKey
                    Dim sysEq As IEquipment = Nothing
                    Dim unp As NEOc.NEO = Nothing


                    If Not showEQKey Is Nothing AndAlso showEQKey <> String.Empty Then
                        sysEq = General.Sistema.getEquipment(showEQKey)
                        ' The exact-type test rejects any subclass of `NEO`.
                        If Not sysEq Is Nothing AndAlso sysEq.GetType = GetType(NEOc.NEO) Then
                            unp = CType(sysEq, NEOc.NEO)
                        End If
                    End If
                    ' If no device is found, `pDataRefreshed` still gets an empty collection.
                    If Not unp Is Nothing AndAlso (Not unp.DLLReference.NeoConfig.ioPins.gpio Is Nothing) Then

                        With unp.DLLReference.NeoConfig.ioPins
                            For i As Integer = 0 To .gpio.Length - 1 Step 1
                                Dim linea1, linea2, linea3, linea4 As String
                                ' For example, i = 11 gives "0012" and "G12".
                                linea1 = String.Format("{0:0000}", i + 1)
                                linea2 = String.Format("G{0:00}", i + 1)
                                linea3 = String.Empty
                                linea4 = String.Empty

                                If .gpio(i).dirOutput Then
                                    linea3 = My.Resources.StringResources.Salida
                                Else
                                    linea3 = My.Resources.StringResources.Entrada
                                End If

                                If .gpio(i).currValue Then
                                    linea4 = My.Resources.StringResources.Alto
                                Else
                                    linea4 = My.Resources.StringResources.Bajo
                                End If

                                Call clsNEOcGUI.frmMain.viewProps.viewGpioList.pAddGpioListEntry(linea1, linea2, linea3, linea4)
                                ' The key and the item are both the 1-based pin index, which is
                                ' unique per pin.
                                listNeo2.Add((i + 1).ToString, (i + 1).ToString)
                            Next

                        End With
                    End If
                    clsNEOcGUI.frmMain.viewProps.viewGpioList.pDataRefreshed(listNeo2)
                    clsNEOcGUI.pHideWaitDialog()

                    listNeo2.Clear()
                End If
            End If

        End If
        ' On the normal path, the dialog is hidden and the mutex is released once it has been
        ' acquired.
        clsNEOcGUI.pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
        Exit Sub
' The error path also hides the dialog and releases the mutex.
exErr:
        clsNEOcGUI.pHideWaitDialog()

        mutProcessingOther.ReleaseMutex()
    End Sub

End Module

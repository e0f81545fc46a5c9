Module mdlNeoOutputDelays

#Region "GUI Functions"

    ''' <summary>
    ''' The wait dialog shown here is closed by hAPI_NeoOutputDelaysDataRetrieval on the first timer
    ''' tick that takes mutProcessingOther, even if that tick lists no data.
    ''' </summary>
    Friend Sub hGui_NeoOutputDelaysStartRefresh(ByVal waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOOutputDelays.Start()
    End Sub

    Friend Sub hGui_NeoOutputDelaysStopRefresh()
        tmrNEOOutputDelays.Stop()
    End Sub

    ''' <summary>
    ''' Nothing is sent when devKey is empty or does not name an NEOExtension. Each delay string
    ''' goes through CByte, so it must be a number from 0 to 255. Otherwise the conversion throws,
    ''' and with no handler here the exception reaches the caller.
    ''' </summary>
    Friend Sub hGui_NeoSetOutputDelays(ByVal devKey As String, ByVal delays() As String)
        Dim genEquip As IEquipment = Nothing
        Dim neoEquip As MELDAREL.Device.NEO240EN = Nothing
        Dim values() As Byte = {}

        'buscamos el dispositivo 
        If (devKey IsNot Nothing AndAlso devKey <> String.Empty) Then

            genEquip = General.Sistema.getEquipment(devKey)

            ' This is an exact type comparison, so a type derived from NEOExtension does not
            ' match.
            If (genEquip.GetType Is GetType(NEOExtension)) Then
                neoEquip = CType(genEquip, NEOExtension).DLLReference
            End If

        End If

        If (neoEquip IsNot Nothing) Then

            If (delays IsNot Nothing) Then

                ReDim values(delays.Length - 1)

                For elemIdx As Integer = 0 To values.Length - 1
                    values(elemIdx) = CByte(delays(elemIdx))
                Next

            End If

            ' When delays is Nothing, values stays an empty array and is still sent.
            Dim res As Collection = neoEquip.foSetOutputsDelays(values)

            'hide Delay dialog
            clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pCloseOutputDelaysEditor()

            pShowErrorDialog(res, "")

            If (General.Sistema.WorkMode = Sys.WorkingMode.Offline) Then
                clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pNeedDataRefresh()
            End If

        End If


    End Sub

#End Region

#Region "Api Functions"

    Friend Sub hAPI_NeoOutputDelaysDataRetrieval()
        'este timer se ejecuta sólo si hay conexión con el NEO y si el visualizador que lo usa está visible
        Dim neoOutputDelaysData As Collection

        On Error GoTo tmrNEOOutputDelays_ERROR

        'comprobamos si estamos procesando otro evento que afecte a la interfaz
        If (Not mutProcessingOther.WaitOne(100)) Then
            ' The mutex was not acquired, so it must not be released here. This tick is skipped
            ' and the next one retries.
            Return
        End If

        'comprobamos la conexion con el NEO
        If (fcCheckNeoMasterAvailable()("state") = API_RESULT.OK) Then

            'comprobamos que el visualizador está visible
            If (clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays IsNot Nothing AndAlso clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.fbIsVisible) Then

                Dim devKey As String = clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.fsWhichDevice
                Dim genEquip As IEquipment = Nothing
                Dim neoEquip As MELDAREL.Device.NEO240EN = Nothing
                Dim avTmpOutIdx As UInt16 = 0
                Dim avTmpOutName As String = String.Empty
                Dim milisDelay As Integer = 0

                'buscamos el dispositivo 
                If (devKey IsNot Nothing AndAlso devKey <> String.Empty) Then

                    genEquip = General.Sistema.getEquipment(devKey)

                    If (genEquip.GetType Is GetType(NEOExtension)) Then
                        neoEquip = CType(genEquip, NEOExtension).DLLReference
                    End If

                End If

                'si todo registrado y disponible
                If (neoEquip IsNot Nothing) Then

                    'primero fuerzo la disponibilidad de datos ya que en esta función sólo nos interesa esa funcionabilidad
                    Dim dataReady = neoEquip.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ALL_FORCED_CHECKED)

                    ' A pending neoUpdateOther only marks the view for refresh and clears the
                    ' flag, and the list is filled on a later tick. The serial ports retrieval
                    ' clears the same flag, so whichever runs first consumes it.
                    If (neoUpdateOther) Then
                        'SI HACE FALTA ACTUALIZAR LOS DATOS DE LA INTERFAZ GRÁFICA 
                        'provocado por un proceso de edición o por un evento desconocido externo
                        clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pNeedDataRefresh()

                        neoUpdateOther = False

                    ElseIf (clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.fbNeedDataRefresh) Then
                        'NO SE HA LEIDO ANTES ESTA DATA o HAY CAMBIOS
                        'Preparo los datos para que se muestren en el formulario
                        neoOutputDelaysData = New Collection

                        With neoEquip.NeoConfig.adau.outputDelay
                            If (.valueMs IsNot Nothing) Then

                                'añadimos los datos al ListView
                                For neoOutIdx As Integer = 0 To CType(genEquip, NEOExtension).OutputCount - 1

                                    ' Channel ids are one-based. With FirstOutputChannelId 17,
                                    ' output 0 is channel 17, shown as "0017", and its name is
                                    ' outputs(16) of the ACTIVE_CONTROLLER equipment.
                                    avTmpOutIdx = CType(genEquip, NEOExtension).FirstOutputChannelId + neoOutIdx
                                    avTmpOutName = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.outputs(avTmpOutIdx - 1).name

                                    'calculamos los milisegundos - cuantos Tics
                                    milisDelay = .valueMs(neoOutIdx) \ 24
                                    ' This is division by 24 rounded up: 50 gives 2 with remainder
                                    ' 2, so 3, while 48 gives exactly 2.
                                    If (.valueMs(neoOutIdx) Mod 24 > 0) Then
                                        milisDelay += 1
                                    End If

                                    'añadimos los datos de los modos de filtrado al visializador
                                    clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pAddListEntry(String.Format("{0:0000}", avTmpOutIdx), _
                                                                                        avTmpOutName, _
                                                                                        .valueMs(neoOutIdx).ToString, milisDelay.ToString)

                                    'añadimos el rele a la colección de datos a mostrar
                                    neoOutputDelaysData.Add(avTmpOutIdx.ToString, avTmpOutIdx.ToString, Nothing, Nothing)

                                Next

                            End If
                        End With

                        'lo envío al form
                        clsNEOcGUI.frmMain.viewProps.viewNeoOutputDelays.pDataRefreshed(neoOutputDelaysData)

                        'ocultamos el splash
                        clsNEOcGUI.pHideWaitDialog()

                        'borramos la colección para el próximo refresco
                        neoOutputDelaysData.Clear()
                        neoOutputDelaysData = Nothing

                    End If

                End If

            End If

        End If

        'ocultamos el splash
        clsNEOcGUI.pHideWaitDialog()

        mutProcessingOther.ReleaseMutex()

        ' Leaving here keeps the normal path out of the error handler, which would release the
        ' mutex a second time.
        Exit Sub

' Runtime errors after the handler is set land here, so the dialog is hidden and the mutex
' released even when reading fails.
tmrNEOOutputDelays_ERROR:
        'ocultamos el splash
        clsNEOcGUI.pHideWaitDialog()

        mutProcessingOther.ReleaseMutex()

    End Sub

#End Region

End Module

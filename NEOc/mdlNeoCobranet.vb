''' <summary>
''' Connects the GUI pages for CobraNet/AES67 sources and broadcast settings to the NEO equipment
''' API. The hGui_ routines check the user's text input and show a warning and return early on bad
''' input. Otherwise they choose the device call that fits the platform (NEO+ project or device or
''' not, NEO or NEOExtension), mark the affected page for refresh when the call fails or the system
''' is offline, and pass the resulting state to pShowErrorDialog. hGui_NeoCobranetStartRefresh opens
''' a wait dialog and starts tmrNEOCobranetDataRetrieval. hAPI_NeoCobranetDataRetrieval, guarded by
''' mutProcessingOther, rebuilds whichever of the two pages is visible and flagged from the device's
''' cached configuration, and closes that dialog. The neoUpdateOther flag is shared by both pages
''' and is consumed by whichever visible page checks it first.
''' </summary>
Module mdlNeoCobranet

#Region "FUNCIONES LLAMADAS DESDE EL GUI"

    ''' <summary>
    ''' Adds a network audio source to the active controller. Each failed input check shows a
    ''' warning and returns without reaching pShowErrorDialog. A failed master check, or any path
    ''' that reaches a device call, ends at that dialog with the last state.
    ''' </summary>
    Friend Sub hGui_NeoCobranetAddSource(ByVal name As String, ByVal desc As String, ByVal bundle As String,
                                         ByVal channel As String, ByVal ipAddr As String, ByVal port As String)

        ' state first holds the master check, then is overwritten by whichever device call runs,
        ' so the final pShowErrorDialog reports the last step reached.
        Dim state As Collection
        Dim result As Collection
        Dim bundleId As UShort
        Dim port2 As UShort
        state = fcCheckNeoMasterAvailable()
        If state.Item("state") = API_RESULT.OK Then
            ' bundleId and port2 start at zero and are passed to foAddAESCustomStream in stream
            ' mode. Their values after that call decide whether the source is linked or the
            ' request is refused.
            bundleId = 0
            port2 = 0

            ' Validate all strings
            name = fsValidateStringForNEO(name)
            desc = fsValidateStringForNEO(desc)

            ' Under NEO+ the bundle text picks the path. Empty text or a positive number takes the
            ' direct AES67 path, where empty text then fails the bundle check. A number of zero or
            ' below selects stream mode using IP and port. For example, "12" adds an AES source on
            ' bundle 12, "0" requests a custom stream at ipAddr:port, and "" shows the
            ' missing-bundle warning.
            If General.Sistema.isNeoPlusProject Then
                'Comprobaciones particulares para la plataforma NEO24/4
                If String.IsNullOrEmpty(bundle) OrElse CDbl(bundle) > 0 Then 'Activar solución para idoneidad, incluiremos IP y puerto solo para que vaya bien la función, pero los ignoraremos
                    ' On this path IP and port are accepted but never sent; only bundle and
                    ' channel reach foAddAESAudioSource.
                    If bundle Is Nothing Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    ElseIf bundle = String.Empty Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    End If
                    If channel Is Nothing Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    ElseIf channel Is String.Empty Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    End If

                    ' CUShort and CByte need numeric text within 0–65535 and 0–255 respectively;
                    ' the channel is sent as a single byte.
                    state = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foAddAESAudioSource(CUShort(bundle), CByte(channel), False, name, desc, False)
                    ' The sources page is marked for reload when the call fails, and in offline
                    ' mode whatever the result.
                    If state.Item("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                    End If
                Else 'Modo stream
                    If channel Is Nothing Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    ElseIf channel Is String.Empty Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    End If
                    If ipAddr Is Nothing Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    ElseIf ipAddr Is String.Empty Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    End If
                    ' Beyond being present, the address must also pass fbCheckValidMulticastIp, or
                    ' the same invalid-IP warning is shown.
                    If mdlGeneralGUI.fbCheckValidMulticastIp(ipAddr) = False Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    End If
                    ' A missing port reuses the missing-bundle message, so the user sees a bundle
                    ' warning for an empty port field.
                    If port Is Nothing Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    ElseIf port Is String.Empty Then
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    End If

                    'Lanzamos la solicitud de reserva del stream (si se ha indicado)
                    ' y una vez tenemos el stream (bien el indicado o el reservado) realizamos el enlace a la fuente.
                    result = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foAddAESCustomStream(ipAddr, CUShort(port), bundleId, port2)
                    state = result
                    If state.Item("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                        ' A nonzero bundleId after the request means a stream is available, so the
                        ' source is created on it with the given channel, name and description.
                        If bundleId > 0 Then
                            state = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foAddAESAudioSource(bundleId, CByte(channel), False, name, desc, False)
                        Else
                            ' With no bundle but a nonzero port2, the request is refused with the
                            ' invalid-IP warning and no source is created. With both still zero,
                            ' state keeps the stream request result and nothing is added.
                            If port2 <> 0 Then
                                'Hay que mostrar error y salir
                                'Como la ip y puerto puede moverse en el tiepo, no vamos a guardarlas en el equipo, para esto el coherente solo seria utilizar bundle
                                'Pero segun especificacion solo es válido direccion y puerto
                                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                                Return
                            End If
                        End If
                    End If

                    If state.Item("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                    End If
                End If
            Else
                ' Outside NEO+ projects both bundle and channel are mandatory and the source is
                ' created as a CobraNet source; IP and port are ignored.
                If bundle Is Nothing Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Return
                ElseIf bundle Is String.Empty Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Return
                End If

                If channel Is Nothing Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Return
                ElseIf channel Is String.Empty Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Return
                End If

                ' Bundle goes as UShort and channel as Byte, for example bundle "300" and channel
                ' "2" become 300 and 2.
                state = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foAddCobranetSource(CUShort(bundle), CByte(channel), name, desc, False)
                If state.Item("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                End If
            End If
        End If
        ' Reached after a failed master check or after any device call; the early returns after
        ' warnings skip it.
        pShowErrorDialog(state, "")
    End Sub

    ''' <summary>
    ''' Changes bundle and channel of an existing source. id is the row key text, so a zero-padded
    ''' key such as "0007" converts to 7 through CByte and CUShort.
    ''' </summary>
    Friend Sub hGui_NeoCobranetEditSource(ByVal id As String, ByVal bundle As String, ByVal channel As String, ByVal fastLink As Boolean)

        Dim state As Collection
        Dim bundleId As UShort
        Dim boolConvertOK As Boolean = False

        state = fcCheckNeoMasterAvailable()

        If state.Item("state") = API_RESULT.OK Then
            ' Under NEO+ only the channel is mandatory; a bundle that does not parse is replaced
            ' by the one already stored for this source.
            If General.Sistema.isNeoPlusProject Then
                'Comprobars particulares para la plataforma NEO24/4
                If channel Is Nothing OrElse channel Is String.Empty Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Return
                End If

                ' TryParse fails for empty text and for values above 65535. Empty text is what the
                ' sources list shows for a NEO+ bundle outside 1–255.
                boolConvertOK = UShort.TryParse(bundle, bundleId)

                If boolConvertOK = False Then
                    'Tenemos un identificador, hay que mirar cual es el bundle universal que almacena
                    Dim idUShort As UShort = CUShort(id)
                    With General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference
                        bundleId = 0
                        ' An empty or missing sources_cn list leaves boolConvertOK False, which
                        ' leads to the missing-bundle warning below.
                        If Not (.NeoConfig.zm.sources_cn Is Nothing OrElse .NeoConfig.zm.sources_cn.Length <= 0) Then
                            For Each src As MELDAREL.Device.NEO240EN.sT_SOURCE_CN_STATUS In .NeoConfig.zm.sources_cn
                                If src.id = idUShort Then
                                    bundleId = src.cn_bundle
                                    boolConvertOK = True
                                    Exit For
                                End If
                            Next
                        End If
                    End With

                    If boolConvertOK = False Then
                        'En este caso no se ha indicado un bundle y no ha sido posible encontrar el stream activo, en este aso saldremos con el
                        ' Error de bundle no específico.
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                        Return
                    End If

                End If

                ' fastLink is forwarded only on NEO+; the CobraNet edit below takes no such
                ' argument.
                state = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foEditAESAudioSource(CByte(id), bundleId, CByte(channel), fastLink, False)
                If state.Item("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                End If

            Else
                ' Outside NEO+ the bundle is checked before the channel, so with both missing only
                ' the bundle warning appears.
                If bundle Is Nothing OrElse bundle Is String.Empty Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Return
                ElseIf channel Is Nothing OrElse channel Is String.Empty Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Return
                End If

                state = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foEditCobranetSource(CByte(id), CUShort(bundle), CByte(channel), False)
                If state.Item("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                End If
            End If
        End If
        pShowErrorDialog(state, "")

    End Sub

    ''' <summary>
    ''' Removes a source by its row key. The same foRemoveCobranetSource call is used for NEO+ and
    ''' CobraNet projects, and the key is converted with CByte, for example "0012" becomes 12.
    ''' </summary>
    Friend Sub hGui_NeoCobranetRemoveSource(ByVal id As String)

        Dim state As Collection

        state = fcCheckNeoMasterAvailable()

        If state.Item("state") = API_RESULT.OK Then
            state = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.foRemoveCobranetSource(CByte(id), False)

            If state.Item("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
            End If
        End If
        pShowErrorDialog(state, "")

    End Sub

    ''' <summary>
    ''' Applies broadcast (transmit) settings to the NEO or NEOExtension named by devKey. The text
    ''' arguments are compared with localized resource strings, so they must carry exactly the
    ''' labels the broadcast page shows.
    ''' </summary>
    Friend Sub hGui_NeoCobranetEditBroadcastValues(ByVal devKey As String, ByVal enable As String, ByVal bundle As String, ByVal privMode As String,
                                                   ByVal sourceEnable() As String, ByVal audioEncrypt As String, ByVal sapAnnounce As String)

        Dim state As Collection
        Dim transmissionEnabled As Boolean
        Dim permanentEnabled As Boolean
        Dim privateMode As Boolean
        Dim disabledSources() As Byte
        Dim i As Integer
        Dim audioEncryption As Boolean
        Dim sapAnnouncement As Boolean

        state = fcCheckNeoMasterAvailable()
        If state.Item("state") = API_RESULT.OK Then
            ' Defaults are transmission and permanent on, private mode, encryption and SAP off,
            ' and no disabled sources; these stand when a text matches none of the labels.
            disabledSources = New Byte() {}
            transmissionEnabled = True
            permanentEnabled = True
            privateMode = False
            audioEncryption = False
            sapAnnouncement = False

            'Obtenemos el equipo
            Dim tEquipment As IEquipment = Nothing
            Dim tNeo As MELDAREL.Device.NEO240EN = Nothing
            ' An empty devKey, or equipment of another type, leaves tNeo as Nothing. Then no call
            ' is made and the dialog receives the OK state of the master check.
            If Not (devKey Is Nothing) AndAlso devKey <> String.Empty Then
                tEquipment = General.Sistema.getEquipment(devKey)
                If tEquipment.GetType() Is GetType(NEO) Then
                    tNeo = CType(tEquipment, NEO).DLLReference
                ElseIf tEquipment.GetType() Is GetType(NEOExtension) Then
                    tNeo = CType(tEquipment, NEOExtension).DLLReference
                End If
            End If

            If Not (tNeo Is Nothing) Then
                ' The enable mode is read only for a NEO; the NEOExtension calls take no
                ' transmission flags. Deshabilitado sets both flags False, HabilitacionDinamica
                ' sets both True, and HabilitacionPermanente sets transmission True and permanent
                ' False. Any other text keeps both True.
                If tEquipment.GetType() Is GetType(NEO) Then
                    'Comprobaciones particulares para la plataforma NEO24/4
                    If enable = My.Resources.StringResources.Deshabilitado Then
                        transmissionEnabled = False
                        permanentEnabled = False
                    ElseIf enable = My.Resources.StringResources.HabilitacionDinamica Then
                        transmissionEnabled = True
                        permanentEnabled = True
                    ElseIf enable = My.Resources.StringResources.HabilitacionPermanente Then
                        transmissionEnabled = True
                        permanentEnabled = False
                    End If
                End If
                If privMode = My.Resources.StringResources.Habilitado Then privateMode = True
                If audioEncrypt = My.Resources.StringResources.Habilitado Then audioEncryption = True
                If sapAnnounce = My.Resources.StringResources.Habilitado Then sapAnnouncement = True
                ' A Nothing array becomes empty, so the loop runs zero times and no source is
                ' disabled.
                If sourceEnable Is Nothing Then
                    sourceEnable = New String() {}
                End If
                ' Each entry labelled Deshabilitado appends its 1-based position. For example,
                ' {Habilitado, Deshabilitado, Habilitado, Deshabilitado} yields {2, 4}, the same
                ' numbering hAPI_NeoCobranetDataRetrieval looks up in cnBroadcast.disabledSources.
                For i = 0 To sourceEnable.Length - 1
                    If sourceEnable(i) = My.Resources.StringResources.Deshabilitado Then
                        ' disabledSources starts as an empty array, not Nothing, so the Preserve
                        ' branch runs and each match grows the array by one element.
                        If disabledSources Is Nothing Then
                            ReDim disabledSources(0)
                        Else
                            ReDim Preserve disabledSources(disabledSources.Length)
                        End If
                        disabledSources(disabledSources.Length - 1) = i + 1
                    End If
                Next

                ' The Adv variants, used when IsNeoPlus is True, also send audio encryption and
                ' SAP announcement; the other two calls leave those settings out. The bundle must
                ' be numeric text within UShort range.
                If tEquipment.GetType() Is GetType(NEO) Then
                    If CType(tEquipment, NEO).IsNeoPlus = True Then
                        state = CType(tEquipment, NEO).DLLReference.foSetSourcesBroacastAdv(transmissionEnabled, permanentEnabled, privateMode,
                                                                                        audioEncryption, sapAnnouncement, CUShort(bundle), disabledSources)
                    Else
                        state = CType(tEquipment, NEO).DLLReference.foSetSourcesBroacast(transmissionEnabled, permanentEnabled, privateMode,
                                                                 CUShort(bundle), disabledSources)
                    End If
                Else
                    If CType(tEquipment, NEOExtension).IsNeoPlus = True Then
                        state = CType(tEquipment, NEOExtension).DLLReference.foSetLiveSourcesTxConfigurationAdv(CUShort(bundle), privateMode,
                                                                        disabledSources, audioEncryption, sapAnnouncement)
                    Else
                        state = CType(tEquipment, NEOExtension).DLLReference.foSetLiveSourcesTxConfiguration(CUShort(bundle), privateMode,
                                                                                     disabledSources)
                    End If
                End If

                ' Marks the broadcast page for refresh, not the sources list.
                If state.Item("state") <> API_RESULT.OK Or General.Sistema.WorkMode = Sys.WorkingMode.Offline Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pNeedDataRefresh()
                End If
            End If
        End If
        pShowErrorDialog(state, "")

    End Sub

    ''' <summary>
    ''' Returns through streamDetails the text for one AES67 receive stream, built from MAC, IP and
    ''' port with the AES67RxStreamDetailsFormat resource. A failed lookup or any exception yields
    ''' an empty string, so no exception leaves this routine.
    ''' </summary>
    Friend Sub hGui_GetAES67StreamInfo(ByVal streamId As Integer, ByRef streamDetails As String)

        Dim strResult As String = String.Empty
        Dim macAddr As String = String.Empty
        Dim ipAddr As String = String.Empty
        Dim port As UShort
        Try
            If General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.fbGetAesStreamInfoAdv(streamId, macAddr, ipAddr, port) Then
                strResult = String.Format(My.Resources.StringResources.AES67RxStreamDetailsFormat, macAddr, ipAddr, port)
            End If
        Catch ex As Exception
            strResult = String.Empty
        End Try
        streamDetails = strResult
    End Sub

    ''' <summary>
    ''' The wait dialog opens before the timer starts; hAPI_NeoCobranetDataRetrieval closes it on
    ''' each run that gets past the mutex.
    ''' </summary>
    Friend Sub hGui_NeoCobranetStartRefresh(ByVal waitTxt As String)
        clsNEOcGUI.pShowWaitDialog(waitTxt, STR_APP_NAME)
        tmrNEOCobranetDataRetrieval.Start()
    End Sub

    Friend Sub hGui_NeoCobranetStopRefresh()
        ' The sources and broadcast pages share this timer; the page shown next is already visible.
        If clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.fbIsVisible() OrElse clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.fbIsVisible() Then Return
        ' Reached only when neither page is visible; the timer stays stopped until
        ' hGui_NeoCobranetStartRefresh starts it again.
        tmrNEOCobranetDataRetrieval.Stop()
    End Sub

#End Region

#Region "FUNCIONES LLAMADAS DESDE LA CLASE DE API"
    'INFO SOBRE CASOS DE USO
    '-Solo recuperamos la lista de fuentes generales del master principal (no de esclavos ni extensiones)
    '  viewNeoCobranetSourcesList: Sucede al entrar en el apartado de fuentes de cn
    Friend Sub hAPI_NeoCobranetDataRetrieval()
        'OJO: Tener en cuenta que esta función puede solaparse en la ejecución dado el caso y por tanto hay que protegerla con un semáforo.
        On Error GoTo errorExit
        ' Waits up to 100 ms for mutProcessingOther. If another run holds it, this call returns at
        ' once without touching the wait dialog or the views. Every later exit, including
        ' errorExit, releases the mutex.
        If mutProcessingOther.WaitOne(100) = False Then Return

        Dim state As Collection
        state = fcCheckNeoMasterAvailable()
        If state.Item("state") <> API_RESULT.OK Then
            'Me he asegurado que ningún proceso o paralelismo puede dejar una ventana de espera abierta con la mutex anterior.
            'Como este proceso es cíclico si se produce un error se aborta aquí hasta la próxima ejecución del mismo.
            clsNEOcGUI.pHideWaitDialog() : mutProcessingOther.ReleaseMutex() : Return
        End If

        'Primero comprobamos la pantalla de fuentes cn.
        If Not clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList Is Nothing Then
            ' The sources list is rebuilt only while it is visible and flagged for refresh;
            ' otherwise this block does nothing.
            If clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.fbIsVisible() Then
                ' neoObj is the active controller, used when the view has no selected key.
                Dim neoObj As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                Dim TmpMacAddr As String = String.Empty
                Dim TmpIpAddr As String = String.Empty
                Dim TmpPort As UShort
                Dim streamIpAddr As String = String.Empty

                ' A pending neoUpdateOther only marks the page and clears the flag, so the rows
                ' are rebuilt on the next run rather than this one. The broadcast block below
                ' reads the same flag.
                If neoUpdateOther Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                    neoUpdateOther = False
                ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.fbNeedDataRefresh() = True Then
                    Dim col As New Collection
                    Dim id As String = clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.fsGetShowItemKey()
                    Dim mdev As IEquipment = Nothing
                    Dim selNeo As NEO = Nothing

                    'Obtenemos el Equipo a mostrar
                    If Not id Is Nothing Then
                        If id <> String.Empty Then
                            mdev = General.Sistema.getEquipment(id)
                            ' selNeo is set from the key only when that equipment is a NEO.
                            If mdev.GetType() Is GetType(NEO) Then selNeo = CType(mdev, NEO)
                        Else
                            selNeo = neoObj
                        End If
                    Else
                        selNeo = neoObj
                    End If

                    With selNeo.DLLReference.NeoConfig.zm
                        If Not (.sources_cn Is Nothing OrElse .sources_cn.Length <= 0) Then
                            Dim tmpStr As String
                            For i As Integer = 0 To .sources_cn.Length - 1
                                ' Only ids 1 to 100 are listed; other entries of sources_cn are
                                ' skipped and their keys are not collected.
                                If (.sources_cn(i).id < 101 AndAlso .sources_cn(i).id > 0) Then
                                    If selNeo.IsNeoPlus = True Then
                                        ' On NEO+ a bundle outside 1–255 is shown blank. That is
                                        ' why hGui_NeoCobranetEditSource looks up the stored
                                        ' bundle when it receives non-numeric bundle text.
                                        If .sources_cn(i).cn_bundle >= 1 And .sources_cn(i).cn_bundle <= 255 Then
                                            tmpStr = .sources_cn(i).cn_bundle.ToString()
                                        Else
                                            tmpStr = ""
                                        End If
                                        'Dibujamos todos los datos que necesitamos
                                        If selNeo.DLLReference.fbGetAesStreamInfoAdv(.sources_cn(i).cn_bundle, TmpMacAddr, TmpIpAddr, TmpPort) Then
                                            streamIpAddr = String.Format(My.Resources.StringResources.AES67RxStreamDetailsFormat, TmpMacAddr, TmpIpAddr, TmpPort)
                                        Else
                                            streamIpAddr = String.Empty
                                        End If
                                    Else
                                        tmpStr = .sources_cn(i).cn_bundle.ToString()
                                    End If
                                    ' The row key is the id padded to four digits, for example id
                                    ' 7 becomes "0007". The same text later reaches the edit and
                                    ' remove routines, which convert it back with CByte.
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pAddCnSourcesListEntry(.sources_cn(i).id.ToString("0000"), .sources_cn(i).name,
                                        .sources_cn(i).desc, tmpStr, .sources_cn(i).cn_channel.ToString(), .sources_cn(i).fastLink, streamIpAddr)
                                    ' col records each listed id as both key and value, "7" for id
                                    ' 7. A duplicate id would make Collection.Add throw, which
                                    ' sends control to errorExit.
                                    col.Add(.sources_cn(i).id.ToString(), .sources_cn(i).id.ToString())
                                End If
                            Next
                        End If
                    End With
                    ' pDataRefreshed receives the ids written in this pass; afterwards the wait
                    ' dialog is hidden and the collection cleared.
                    clsNEOcGUI.frmMain.viewProps.viewNeoCobranetSourcesList.pDataRefreshed(col)
                    clsNEOcGUI.pHideWaitDialog()
                    col.Clear()

                End If
            End If
        End If

        'Segundo comprobamos la pantalla de cn broadcast.
        If Not clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast Is Nothing Then
            If clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.fbIsVisible() Then
                Dim id As String = clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.fsGetShowItemKey()
                Dim mdev As IEquipment = Nothing
                Dim neoDll As MELDAREL.Device.NEO240EN = Nothing
                Dim sources As Integer = 0

                'Obtenemos el Equipo a mostrar
                Dim devNeo As NEO = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                Dim isMergedEquipment As Boolean = False
                Dim ipAddr As String = "0.0.0.0"

                ' An empty key, or a device that is neither NEO nor NEOExtension, leaves neoDll
                ' Nothing and the page untouched. sources is the count of configured sources (NEO)
                ' or live sources (extension), and isMergedEquipment follows IsNeoPlus.
                If Not id Is Nothing AndAlso id <> String.Empty Then
                    mdev = General.Sistema.getEquipment(id)
                    If mdev.GetType() Is GetType(NEO) Then
                        neoDll = CType(mdev, NEO).DLLReference
                        sources = CType(mdev, NEO).DLLReference.NeoConfig.zm.sources.Length
                        isMergedEquipment = CType(mdev, NEO).IsNeoPlus
                    ElseIf mdev.GetType() Is GetType(NEOExtension) Then
                        neoDll = CType(mdev, NEOExtension).DLLReference
                        sources = CType(mdev, NEOExtension).DLLReference.NeoConfig.zm_ex.liveSources.Length
                        isMergedEquipment = CType(mdev, NEOExtension).IsNeoPlus
                    End If
                End If

                If Not neoDll Is Nothing Then
                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.fbIsInEditMode()
                    Dim onDateValue = devNeo.DLLReference.OnDate(MELDAREL.Device.NEO240EN.NEO_DATA_VERSIONS.ONE_MINUTELY_DATA)

                    ' neoUpdateOther is consumed the same way as in the sources block: mark now,
                    ' rebuild on the next run.
                    If neoUpdateOther Then
                        clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pNeedDataRefresh()
                        neoUpdateOther = False
                    ElseIf clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.fbNeedDataRefresh() = True Then
                        Dim col As New Collection
                        If mdev.GetType() Is GetType(NEO) Then
                            With neoDll.NeoConfig.zm
                                Dim tmpStr As String = String.Empty
                                Dim tmpItem As String = String.Empty
                                ' Row numbers come from the Byte i, printed with two digits. On a
                                ' NEO the rows are 01 broadcast mode, 02 private mode, 03 bundle
                                ' or stream id, then 04 encryption and 05 SAP on NEO+ only, then
                                ' one row per source. With 8 sources, the source rows are 06 to 13
                                ' on NEO+ and 04 to 11 without it.
                                Dim i As Byte = 1

                                'Section con datos comunes para Neo+ y Neo4
                                If .cnBroadcast.enable Then
                                    If .cnBroadcast.dinamic Then
                                        tmpStr = My.Resources.StringResources.HabilitacionDinamica
                                    Else
                                        tmpStr = My.Resources.StringResources.HabilitacionPermanente
                                    End If
                                Else
                                    tmpStr = My.Resources.StringResources.Deshabilitado
                                End If

                                clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.DifusionDeFuentesLocales, tmpStr, String.Empty)
                                col.Add(i.ToString(), i.ToString())

                                i += 1
                                If .cnBroadcast.privateMode Then
                                    tmpStr = My.Resources.StringResources.Habilitado
                                Else
                                    tmpStr = My.Resources.StringResources.Deshabilitado
                                End If
                                clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.ModoPrivado, tmpStr, String.Empty)
                                col.Add(i.ToString(), i.ToString())

                                i += 1
                                tmpStr = .cnBroadcast.bundle.ToString()
                                ' On NEO+ the third row shows the stream id, with the stream IP
                                ' from fbGetAesStreamInfo, prefixed by a resource label, in the
                                ' detail column. Otherwise the row is labelled as the transmit
                                ' bundle and has no detail.
                                If isMergedEquipment Then
                                    'UUID de stream AES67 
                                    neoDll.fbGetAesStreamInfo(.cnBroadcast.bundle, ipAddr)
                                    ipAddr = String.Concat(My.Resources.StringResources.AES67TransmisionDireccionIPdeStream, ": ", ipAddr)
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.AES67IdStreamTransmision, tmpStr, ipAddr)
                                Else
                                    'Numero de bundle
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.BundleDeTransmision, tmpStr, String.Empty)
                                End If
                                col.Add(i.ToString(), i.ToString())

                                'Datos extra de Neo+
                                If isMergedEquipment Then
                                    i += 1
                                    'Flag de habilitación de encriptación de audio en envío 
                                    '   (solo para Neo+)
                                    If .cnBroadcast.encryptAudio Then
                                        tmpStr = My.Resources.StringResources.Habilitado
                                    Else
                                        tmpStr = My.Resources.StringResources.Deshabilitado
                                    End If
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.AES67HabilitarEncriptacionDeAudioMELDAREL, tmpStr, String.Empty)
                                    col.Add(i.ToString(), i.ToString())

                                    i += 1
                                    'Flag de habilitación del anuncio SAP
                                    '   (solo para Neo+)
                                    If .cnBroadcast.sapAnnouncement Then
                                        tmpStr = My.Resources.StringResources.Habilitado
                                    Else
                                        tmpStr = My.Resources.StringResources.Deshabilitado
                                    End If
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.AES67HabilitarAnuncioSAP, tmpStr, String.Empty)
                                    col.Add(i.ToString(), i.ToString())
                                End If

                                'Recorremos la lista de fuentes para poder ver el estado de salida de cada una de ellas.
                                For sourceId As Integer = 1 To sources
                                    ' A source shows as disabled when its 1-based number appears
                                    ' in cnBroadcast.disabledSources, the numbering
                                    ' hGui_NeoCobranetEditBroadcastValues writes.
                                    If Array.IndexOf(.cnBroadcast.disabledSources, CByte(sourceId)) >= 0 Then
                                        tmpStr = My.Resources.StringResources.Deshabilitado
                                    Else
                                        tmpStr = My.Resources.StringResources.Habilitado
                                    End If
                                    ' Sources 6, 7 and 8 get fixed names (EMIC, MSG 1, MSG 2);
                                    ' every other source is labelled with its number padded to
                                    ' four digits, for example 3 becomes "0003".
                                    If sourceId = 6 Then
                                        tmpItem = String.Concat(My.Resources.StringResources.Entrada, " ", My.Resources.StringResources.EMIC)
                                    ElseIf sourceId = 7 Then
                                        tmpItem = String.Concat(My.Resources.StringResources.Entrada, " ", My.Resources.StringResources.MSG, "1")
                                    ElseIf sourceId = 8 Then
                                        tmpItem = String.Concat(My.Resources.StringResources.Entrada, " ", My.Resources.StringResources.MSG, "2")
                                    Else
                                        tmpItem = String.Concat(My.Resources.StringResources.Entrada, " ", sourceId.ToString("0000"))
                                    End If
                                    i += 1
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), tmpItem, tmpStr, String.Empty)
                                    col.Add(i.ToString(), i.ToString())

                                Next
                            End With
                        Else
                            ' The NEOExtension layout has no broadcast-mode row. It shows 01
                            ' private mode, 02 bundle or stream id, then 03 and 04 on NEO+, then
                            ' one row per live source.
                            With neoDll.NeoConfig.zm_ex
                                Dim tmpStr As String = String.Empty
                                Dim i As Byte = 1

                                'Section con datos comunes para Neo+ y Neo4
                                If .liveSourceTxPrivateMode Then
                                    tmpStr = My.Resources.StringResources.Habilitado
                                Else
                                    tmpStr = My.Resources.StringResources.Deshabilitado
                                End If
                                clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.ModoPrivado, tmpStr, String.Empty)
                                col.Add(i.ToString(), i.ToString())

                                i += 1
                                tmpStr = .liveSourceTxBundle.ToString()
                                If isMergedEquipment Then
                                    'UUID de stream AES67 
                                    If .liveSourceTxBundle = 0 Then
                                        ipAddr = String.Empty
                                    Else
                                        neoDll.fbGetAesStreamInfo(.liveSourceTxBundle, ipAddr)
                                        ipAddr = String.Concat(My.Resources.StringResources.AES67TransmisionDireccionIPdeStream, ": ", ipAddr)
                                    End If
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.AES67IdStreamTransmision, tmpStr, ipAddr)
                                Else
                                    'Numero de bundle
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.BundleDeTransmision, tmpStr, String.Empty)
                                End If
                                col.Add(i.ToString(), i.ToString())

                                'Datos extra de Neo+
                                If isMergedEquipment Then
                                    i += 1
                                    'Flag de habilitación de encriptación de audio en envío 
                                    '   (solo para Neo+)
                                    If .liveSourceTxAudioEncrypt Then
                                        tmpStr = My.Resources.StringResources.Habilitado
                                    Else
                                        tmpStr = My.Resources.StringResources.Deshabilitado
                                    End If
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.AES67HabilitarEncriptacionDeAudioMELDAREL, tmpStr, String.Empty)
                                    col.Add(i.ToString(), i.ToString())

                                    i += 1
                                    'Flag de habilitación del anuncio SAP
                                    '   (solo para Neo+)
                                    If .liveSourceTxSapAnnouncement Then
                                        tmpStr = My.Resources.StringResources.Habilitado
                                    Else
                                        tmpStr = My.Resources.StringResources.Deshabilitado
                                    End If
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.AES67HabilitarAnuncioSAP, tmpStr, String.Empty)
                                    col.Add(i.ToString(), i.ToString())

                                End If

                                'Recorremos la lista de fuentes para poder ver el estado de salida de cada una de ellas.
                                For sourceId As Integer = 1 To sources
                                    ' Live source n reads element n-1 of liveSources and uses its
                                    ' own txDisabled flag rather than a list of disabled numbers.
                                    If .liveSources(sourceId - 1).txDisabled Then
                                        tmpStr = My.Resources.StringResources.Deshabilitado
                                    Else
                                        tmpStr = My.Resources.StringResources.Habilitado
                                    End If
                                    i += 1
                                    clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", i), My.Resources.StringResources.FuenteLive & " " & sourceId.ToString(), tmpStr, String.Empty)
                                    col.Add(i.ToString(), i.ToString())

                                Next
                            End With
                        End If
                        ' As with the sources list, the page gets the row keys written in this
                        ' pass, then the wait dialog is hidden and the collection cleared.
                        clsNEOcGUI.frmMain.viewProps.viewNeoCnBroadcast.pDataRefreshed(col)
                        clsNEOcGUI.pHideWaitDialog()
                        col.Clear()

                    End If
                End If
            End If
        End If

        ' The normal exit hides the wait dialog even when no page needed rebuilding, so the dialog
        ' opened by hGui_NeoCobranetStartRefresh closes on the first completed run; then the mutex
        ' is released.
        clsNEOcGUI.pHideWaitDialog() : mutProcessingOther.ReleaseMutex() : Return

' Any runtime error after On Error GoTo lands here and goes through the same cleanup, so a failure
' in one cycle leaves the mutex free for the next.
errorExit:
        clsNEOcGUI.pHideWaitDialog() : mutProcessingOther.ReleaseMutex() : Return
    End Sub

#End Region

End Module

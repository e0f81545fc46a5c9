' Bridges GUI API commands for network audio sources on NEO equipment to the device library
' reached through DLLReference, and rebuilds the two views that show them. The sources are
' Cobranet bundles, plus AES67 streams on NEO plus projects. Each command handler checks
' fcCheckNeoMasterAvailable, validates the GUI strings, picks the Cobranet or NEO plus path, calls
' the library, marks viewNeoCobranetSourcesList or viewNeoCnBroadcast for refresh and passes the
' result collection to pShowErrorDialog. hGui_NeoCobranetStartRefresh shows a wait dialog and
' starts tmrNEOCobranetDataRetrieval. hAPI_NeoCobranetDataRetrieval rebuilds whichever visible
' view is marked dirty from the device configuration, guarded by the shared mutProcessingOther
' mutex and coordinated through the shared neoUpdateOther flag.
Imports MELDAREL.Device

Module mdlNeoCobranet


    ''' <summary>
    ''' Handles the GUI commands from the API for adding a COBRANET source
    ''' </summary>
    ''' <param name="name">New source name</param>
    ''' <param name="desc">New source description</param>
    ''' <param name="bundle">New source bundle</param>
    ''' <param name="channel">New source channel</param>
    Friend Sub hGui_NeoCobranetAddSource(ByVal name As String,
                                          ByVal desc As String,
                                          ByVal bundle As String,
                                          ByVal channel As String,
                                          ByVal ipAddr As String,
                                          ByVal port As String)

        Dim result As Collection
        ' Every handler starts from the master-availability result. When it is not OK, no device
        ' call is made and this same collection is what pShowErrorDialog receives at the end.
        result = fcCheckNeoMasterAvailable()
        If result("state") = API_RESULT.OK Then

            ' bundleNumber and nei start at zero and are only read after foAddAESCustomStream in
            ' the AES67 branch, where a non-zero value decides the next step.
            Dim bundleNumber As UInt16 = 0
            Dim nei As UInt16 = 0

            'Validate entries for name and description
            name = fsValidateStringForNEO(name)
            ' Name and description both go through fsValidateStringForNEO before any branch, so
            ' every device call below receives the adjusted text rather than the raw GUI input.
            desc = fsValidateStringForNEO(desc)

            ' On a NEO plus project the bundle text chooses the kind of source: empty or positive
            ' takes the bundle route, zero or negative adds an AES67 stream. For example, bundle
            ' "3" calls foAddAESAudioSource with bundle 3, bundle "0" goes to the AES67 branch,
            ' and an empty bundle enters the first branch and stops at the missing-bundle warning.
            If Sistema.isNeoPlusProject Then

                'NEO plus permits the addition of broadcast Technology.AES67 streams besides the Cobranet cn ones.

                If String.IsNullOrEmpty(bundle) OrElse CDbl(bundle) > 0 Then

                    'VARIANT are source without specified bundle
                    If bundle Is Nothing Then
                        ' Null and empty bundles both reach this branch through IsNullOrEmpty, and
                        ' each stops here with the missing-bundle warning. Every Exit Sub in these
                        ' checks also skips the pShowErrorDialog call at the end.
                        foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    ElseIf bundle = String.Empty Then
                        foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If
                    ' A channel is required on every add path; it is later converted with CByte,
                    ' so the device call only takes channel values 0 to 255.
                    If channel Is Nothing Then
                        foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    ElseIf channel Is String.Empty Then
                        foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If

                    ' Positive bundle: the source is bound to the given bundle number, converted
                    ' with CUShort so it must fit 0 to 65535.
                    result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.foAddAESAudioSource(CUShort(bundle), CByte(channel), False, name, desc, False)

                    'Avoid sending dialog info when working in online test mode
                    If result("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.ONLINE_TEST_MODE Then
                        ' The list is marked for refresh when the add did not return state 1, or
                        ' in online test mode whatever the result. The same rule follows every
                        ' device call in this module.
                        frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                    End If
                Else
                    'Add a Technology.AES67 stream
                    If channel Is Nothing Then
                        ' AES67 path: the channel is checked first, then a multicast IP and a
                        ' port, and each missing or rejected value ends the method with a warning.
                        foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    ElseIf channel Is String.Empty Then
                        foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If

                    'Is AES67, so ipAddress and port must be checked before proceeding
                    If ipAddr Is Nothing Then
                        ' A null or empty address gets the invalid-IP warning before any format
                        ' check is attempted.
                        foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    ElseIf ipAddr Is String.Empty Then
                        foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If
                    'Check IP address validity
                    If Not fbCheckValidMulticastIp(ipAddr) Then
                        ' fbCheckValidMulticastIp decides which address formats pass; a non-empty
                        ' address it rejects gets the same warning as a missing one.
                        foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If

                    If port Is Nothing Then
                        ' The port is mandatory on this path only; the Cobranet and bundle routes
                        ' never read it.
                        foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    ElseIf port Is String.Empty Then
                        foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If

                    ' The port is converted with CUShort, so it must be a whole number from 0 to
                    ' 65535. bundleNumber and nei are handed to the stream call and examined right
                    ' after it.
                    result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.foAddAESCustomStream(ipAddr, CUShort(port), bundleNumber, nei)

                    ' Only a successful stream add (state 1) is followed up. If bundleNumber is
                    ' above 0, a source is created on that stream number with the GUI channel.
                    ' Otherwise a non-zero nei ends with the invalid-IP warning, and when both
                    ' stay 0 the stream result alone is reported.
                    If result("state") = 1 Then
                        If bundleNumber > 0 Then
                            'Example if the aes67 device sends 4 channel in multicast they result in streams. IP2, IP3, IP4, and IP5
                            'We have to add an entry for each ip: f.e. the gui sends "name1, desc1, stream:2.1", then "name2, desc2, stream: 3.1", etc

                            result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.foAddAESAudioSource(bundleNumber, CByte(channel), False, name, desc, False)

                        ElseIf nei <> 0 Then

                            'Both bundleNumber and nei must be 0
                            foShowOkDialog(My.Resources.StringResources.ErrorDireccionIpNoValida, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                            ' This exit skips both the list refresh and pShowErrorDialog, so the
                            ' warning just shown is the only feedback.
                            Exit Sub

                        End If
                    End If

                    'Avoid sending dialog info when working in online test mode
                    If result("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.ONLINE_TEST_MODE Then
                        ' Here result comes from the source add when one was made, otherwise from
                        ' the stream add, and that value drives both the refresh and the error
                        ' dialog.
                        frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                    End If

                End If

            Else
                'Different validations depending on the equipment mode
                'FOR VARIANT 6 FUENTES
                If bundle Is Nothing Then
                    ' Non-NEO-plus projects accept only Cobranet sources, so bundle and channel
                    ' are both mandatory and no IP or port is read.
                    foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                ElseIf bundle Is String.Empty Then
                    foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If
                If channel Is Nothing Then
                    foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                ElseIf channel Is String.Empty Then
                    foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                ' CUShort(bundle) and CByte(channel) limit the bundle to 0 to 65535 and the
                ' channel to 0 to 255 for this call; ipAddr and port are ignored.
                result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.foAddCobranetSource(CUShort(bundle), CByte(channel), name, desc, False)

                'Avoid sending dialog info when working in online test mode
                If result("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.ONLINE_TEST_MODE Then
                    frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                End If

            End If

        End If

        ' Reached by every path that did not leave early, including the master-unavailable case;
        ' pShowErrorDialog gets whichever result was assigned last.
        pShowErrorDialog(result, "")

    End Sub

    ''' <summary>
    ''' Handles the GUI commands from the API for editing a COBRANET source
    ''' </summary>
    ''' <param name="id">Source ID to be edit</param>
    ''' <param name="bundle">New source bundle</param>
    ''' <param name="channel">New source channel</param>
    Friend Sub hGui_NeoCobranetEditSource(ByVal id As String,
                                          ByVal bundle As String,
                                          ByVal channel As String,
                                          ByVal fastLink As Boolean)

        Dim result As Collection
        result = fcCheckNeoMasterAvailable()
        ' validBundle receives the parsed or looked-up bundle, and hasValpidBundle records whether
        ' one was found by either route.
        Dim validBundle As UInt16
        Dim hasValpidBundle As Boolean = False
        If result("state") = API_RESULT.OK Then
            ' NEO plus: the channel is required but the bundle is optional, because a missing one
            ' can be recovered from the stored source.
            If Sistema.isNeoPlusProject Then
                If channel Is Nothing OrElse channel Is String.Empty Then
                    foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If
                ' UInt16.TryParse fails on null, empty or non-numeric text and on values above
                ' 65535; in that case the source's current bundle is used instead.
                hasValpidBundle = UInt16.TryParse(bundle, validBundle)
                If Not hasValpidBundle Then
                    ' Fallback lookup: scan sources_cn for the entry whose id matches and reuse
                    ' its cn_bundle. Example: id "12" with bundle "" and a stored source 12 on
                    ' bundle 40 edits source 12 and keeps bundle 40.
                    Dim intSourceId As UInt16
                    Dim targetSrcCn As NEO240EN.sT_SOURCE_CN_STATUS

                    'Retrieve the source id of the cn source
                    intSourceId = CUShort(id)

                    ' The With block only reads the objective NEO's configuration; nothing is
                    ' written to it here.
                    With Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference

                        'Check if the intSourceId is a valid cn source 
                        validBundle = 0

                        ' A null or empty sources_cn leaves hasValpidBundle False, which ends in
                        ' the missing-bundle warning below.
                        If .NeoConfig.zm.sources_cn IsNot Nothing AndAlso .NeoConfig.zm.sources_cn.Length > 0 Then

                            For Each targetSrcCn In .NeoConfig.zm.sources_cn

                                If targetSrcCn.id = intSourceId Then

                                    validBundle = targetSrcCn.cn_bundle
                                    hasValpidBundle = True
                                    ' Stops at the first matching id, so if ids repeated, the
                                    ' earliest entry's bundle would be used.
                                    Exit For

                                End If

                            Next

                        End If

                    End With

                    If Not hasValpidBundle Then
                        'If it is a aes67 source id a valid bundle must be specified by GUI
                        foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                        Exit Sub
                    End If

                End If
                ' The id is converted with CByte, so it must be 0 to 255 for this call; fastLink
                ' is passed through unchanged.
                result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.foEditAESAudioSource(CByte(id), validBundle, CByte(channel), fastLink, False)
                If result("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.ONLINE_TEST_MODE Then
                    frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                End If

            Else

                ' Classic mode: both bundle and channel are mandatory, and fastLink is not used on
                ' this path.
                If bundle Is Nothing OrElse bundle Is String.Empty Then
                    foShowOkDialog(My.Resources.StringResources.ErrorBundleNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If
                If channel Is Nothing OrElse channel Is String.Empty Then
                    foShowOkDialog(My.Resources.StringResources.ErrorCanalNoEspecificado, CStr(STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                ' Same ranges as in the add handler: the id and channel go through CByte, the
                ' bundle through CUShort.
                result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.foEditCobranetSource(CByte(id), CUShort(bundle), CByte(channel), False)
                If result("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.ONLINE_TEST_MODE Then
                    frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                End If
            End If
        End If

        pShowErrorDialog(result, "")

    End Sub

    ''' <summary>
    ''' Handles the GUI commands from the API for removing a COBRANET source
    ''' </summary>
    ''' <param name="id">Source ID to be remove</param>
    Friend Sub hGui_NeoCobranetRemoveSource(ByVal id As String)

        Dim result As Collection
        result = fcCheckNeoMasterAvailable()
        If result("state") = API_RESULT.OK Then
            ' Only the id is sent, converted with CByte (0 to 255). Whether such a source exists
            ' is left to the library's result, which drives the refresh and the error dialog.
            result = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.foRemoveCobranetSource(CByte(id), False)
            If result("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.ONLINE_TEST_MODE Then
                frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
            End If
        End If

        pShowErrorDialog(result, "")

    End Sub

    ''' <summary>
    ''' Handles the GUI commands from the API for editing a COBRANET source
    ''' </summary>
    ''' <param name="bundle">New broadcast source bundle</param>
    ''' <param name="sourceEnable">New source broadcast enable status</param>
    Friend Sub hGui_NeoCobranetEditBroadcastValues(ByVal devKey As String,
                                                    ByVal enable As String,
                                                    ByVal bundle As String,
                                                    ByVal privMode As String,
                                                    ByVal sourceEnable() As String,
                                                    ByVal audioEncrypt As String,
                                                    ByVal sapAnnounce As String)

        Dim result As Collection
        result = fcCheckNeoMasterAvailable()
        If result("state") = API_RESULT.OK Then

            ' An upper bound of -1 gives an empty, non-null array. The Nothing test below is
            ' therefore never true for it, every growth goes through ReDim Preserve, and an empty
            ' array means no source is disabled.
            Dim disabledSources((-1)) As Byte   'Array of byte.
            ' enableTx and isDinamicEnable default to enabled and dynamic. They only change for a
            ' NEO device, and an enable text matching none of the three options keeps these
            ' defaults.
            Dim enableTx As Boolean = True      'Broadcast enable. Valid for NeoPlus. (NEO variant)
            Dim isDinamicEnable As Boolean = True 'Dinamic enable. Valid for NeoPlus. (NEO variant)
            ' privateMode and the two MELDAREL_V3 flags become True only when the GUI text equals
            ' the Habilitado resource exactly; any other text, including Nothing, leaves them
            ' False.
            Dim privateMode As Boolean = False
            Dim audioEncrypt_MELDAREL_V3 As Boolean = False
            Dim sapAnnounce_MELDAREL_V3 As Boolean = False
            ' os and neoDll stay Nothing when devKey is empty or names equipment that is neither
            ' NEO nor NEOExtension, and then nothing is written to any device.
            Dim os As IEquipment = Nothing  'The object that contains the neo.
            Dim neoDll As NEO240EN = Nothing 'The dll of the neo.

            'Gets the neo that contains the neo variant.
            If devKey IsNot Nothing AndAlso Not devKey = String.Empty Then
                os = Sistema.getEquipment(devKey)
                If os.GetType Is GetType(NEO) Then
                    neoDll = CType(os, NEO).DLLReference
                ElseIf os.GetType Is GetType(NEOExtension) Then
                    neoDll = CType(os, NEOExtension).DLLReference
                End If
            End If

            ' Without a device library the method only reports the master-check result through
            ' pShowErrorDialog.
            If neoDll IsNot Nothing Then
                'Reads the data sent by GUI (the new settings)
                If os.GetType Is GetType(NEO) Then
                    ' The enable mode only applies to NEO. Deshabilitado clears both flags,
                    ' HabilitacionDinamica sets both, and HabilitacionPermanente enables
                    ' transmission without the dynamic flag.
                    If enable = My.Resources.StringResources.Deshabilitado Then
                        enableTx = False
                        isDinamicEnable = False
                    ElseIf enable = My.Resources.StringResources.HabilitacionDinamica Then
                        enableTx = True
                        isDinamicEnable = True
                    ElseIf enable = My.Resources.StringResources.HabilitacionPermanente Then
                        enableTx = True
                        isDinamicEnable = False
                    End If
                End If
                If privMode = My.Resources.StringResources.Habilitado Then
                    privateMode = True
                End If
                If audioEncrypt = My.Resources.StringResources.Habilitado Then audioEncrypt_MELDAREL_V3 = True
                If sapAnnounce = My.Resources.StringResources.Habilitado Then sapAnnounce_MELDAREL_V3 = True
                'Reads the sources enable/disable settings
                If sourceEnable Is Nothing Then sourceEnable = New String() {}
                ' Source numbers are 1-based: position i in sourceEnable is source i + 1. Example:
                ' {Habilitado, Deshabilitado, Habilitado, Deshabilitado} grows disabledSources to
                ' {2, 4}, which the broadcast view later matches against sources 1 to maxSources.
                For i As Int32 = 0 To sourceEnable.Length - 1
                    If sourceEnable(i) = My.Resources.StringResources.Deshabilitado Then
                        If disabledSources Is Nothing Then
                            ReDim disabledSources(0)
                        Else
                            ReDim Preserve disabledSources(disabledSources.Length)
                        End If
                        disabledSources(disabledSources.Length - 1) = i + 1
                    End If
                Next
                'Retrieve the new values from GUI and save them into the NEO or NeoExtension
                If os.GetType Is GetType(NEO) Then
                    'Changes the values into the NeoConfig.
                    If CType(os, NEO).IsNeoPlus Then
                        ' NEO plus devices get the Adv call, which also carries the audio
                        ' encryption and SAP announcement flags; for a plain NEO those GUI fields
                        ' are not sent. The bundle goes through CUShort in every variant.
                        result = CType(os, NEO).DLLReference.foSetSourcesBroacastAdv(enableTx, isDinamicEnable, privateMode, audioEncrypt_MELDAREL_V3, sapAnnounce_MELDAREL_V3, CUShort(bundle), disabledSources)
                    Else
                        result = CType(os, NEO).DLLReference.foSetSourcesBroacast(enableTx, isDinamicEnable, privateMode, CUShort(bundle), disabledSources)
                    End If
                Else
                    ' NEOExtension calls take no enable mode. They send the bundle, private mode
                    ' and disabled list, plus the two MELDAREL_V3 flags on NEO plus.
                    If CType(os, NEOExtension).IsNeoPlus Then
                        result = CType(os, NEOExtension).DLLReference.foSetLiveSourcesTxConfigurationAdv(CUShort(bundle), privateMode, disabledSources, audioEncrypt_MELDAREL_V3, sapAnnounce_MELDAREL_V3)
                    Else
                        result = CType(os, NEOExtension).DLLReference.foSetLiveSourcesTxConfiguration(CUShort(bundle), privateMode, disabledSources)
                    End If
                End If

                ' A non-OK result or online test mode marks the broadcast view, not the sources
                ' list, for rebuilding.
                If result("state") <> 1 Or Sistema.WorkMode = Sys.WorkingMode.ONLINE_TEST_MODE Then
                    frmMain.viewProps.viewNeoCnBroadcast.pNeedDataRefresh()
                End If

            End If
        End If

        pShowErrorDialog(result, "")
    End Sub


    ''' <summary>
    ''' Fills streamDetails with the formatted multicast address, channels and ptime of one stream
    ''' on the objective NEO. When fbGetAesStreamInfoAdv returns False or anything throws, the
    ''' string is empty. streamDetails is always assigned, so callers never keep their old value.
    ''' </summary>
    Friend Sub hGui_GetAES67StreamInfo(ByVal streamId As Integer, ByRef streamDetails As String)

        Dim response As String = String.Empty
        Dim multicastAddress As String = String.Empty
        Dim channels As String = String.Empty
        Dim ptime As UInt16

        Try
            If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE).DLLReference.fbGetAesStreamInfoAdv(streamId, multicastAddress, channels, ptime) Then
                response = String.Format(My.Resources.StringResources.AES67RxStreamDetailsFormat, multicastAddress, channels, ptime)
            End If
        Catch ex As Exception
            response = String.Empty
        End Try

        streamDetails = response

    End Sub

    ''' <summary>
    ''' Handles the GUI commands from the API for Starting to check for changes in the NEO AES configurations
    ''' </summary>
    Friend Sub hGui_NeoCobranetStartRefresh(ByVal waitTxt As String)
        ' The wait dialog shown here stays up until hAPI_NeoCobranetDataRetrieval hides it; that
        ' routine calls pHideWaitDialog on every path after it takes the mutex.
        pShowWaitDialog(waitTxt, CStr(STR_APP_NAME))
        ' Starts tmrNEOCobranetDataRetrieval, which keeps running until
        ' hGui_NeoCobranetStopRefresh stops it.
        tmrNEOCobranetDataRetrieval.Start()
    End Sub

    ''' <summary>
    '''  Handles the GUI commands from the API for Stoping to check for changes in the NEO AES configurations
    ''' </summary>
    Friend Sub hGui_NeoCobranetStopRefresh()
        ' Only the timer is stopped; no dialog is hidden, and the views keep whatever they last
        ' showed.
        tmrNEOCobranetDataRetrieval.Stop()
    End Sub

    ''' <summary>
    ''' Handles the cobranet data retrieved from the NEO to update the configuration on the system
    ''' </summary>
    Friend Sub hAPI_NeoCobranetDataRetrieval()
        ' Any runtime error in the body jumps to errHand, which hides the wait dialog and releases
        ' the mutex, so a failure midway through a rebuild still frees it.
        On Error GoTo errHand
        Dim NeoOS As NEO
        Dim ptime As UInt16

        ' If mutProcessingOther cannot be taken within 100 ms, the call returns at once without
        ' hiding the dialog. Every later exit releases the mutex exactly once: the edit-mode exit,
        ' the normal end and errHand.
        If Not mutProcessingOther.WaitOne(100) Then Exit Sub

        ' Both views are skipped when the master is unavailable; control still reaches the shared
        ' cleanup at the end.
        If fcCheckNeoMasterAvailable()("state") = API_RESULT.OK Then
            ' The sources list is only rebuilt while it exists and is visible.
            If frmMain.viewProps.viewNeoCobranetSourcesList IsNot Nothing AndAlso _
               frmMain.viewProps.viewNeoCobranetSourcesList.fbIsVisible() Then

                NeoOS = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE)

                Dim multicast As String = String.Empty
                Dim neoMulticastAddr As String = String.Empty
                Dim neoChannelRunning As String = String.Empty


                ' The neoUpdateOther flag is shared with the broadcast view below. When it is set,
                ' this tick only marks the list dirty and clears the flag, and the rebuild happens
                ' on a later tick. Because it is cleared here, the broadcast view is marked dirty
                ' here as well.
                If neoUpdateOther Then
                    frmMain.viewProps.viewNeoCobranetSourcesList.pNeedDataRefresh()
                    If frmMain.viewProps.viewNeoCnBroadcast IsNot Nothing Then frmMain.viewProps.viewNeoCnBroadcast.pNeedDataRefresh()
                    neoUpdateOther = False
                Else
                    ' Rebuild only when the view has been marked dirty through pNeedDataRefresh,
                    ' by a handler above or by the neoUpdateOther branch on an earlier call.
                    If frmMain.viewProps.viewNeoCobranetSourcesList.fbNeedDataRefresh() Then
                        Dim bundleCh As String
                        Dim itemsList As New Collection

                        Dim zoneMngr As NEO240EN.sT_ZONE_MANAGER

                        ' The view's key picks the device to show: a null or empty key means the
                        ' objective NEO, and a key for a NEO device means that device.
                        Dim showKey As String = frmMain.viewProps.viewNeoCobranetSourcesList.fsGetShowItemKey()
                        Dim target As IEquipment = Nothing

                        Dim showNeo As NEO = Nothing

                        If showKey IsNot Nothing Then
                            If showKey <> String.Empty Then
                                target = Sistema.getEquipment(showKey)
                                If target.GetType Is GetType(NEO) Then
                                    showNeo = CType(target, NEO)
                                End If
                            Else
                                showNeo = NeoOS
                            End If
                        Else
                            showNeo = NeoOS
                        End If

                        ' All rows come from NeoConfig.zm of the chosen device; the only extra
                        ' library query is the per-source AES stream info on NEO plus.
                        zoneMngr = showNeo.DLLReference.NeoConfig.zm

                        If zoneMngr.sources_cn IsNot Nothing AndAlso zoneMngr.sources_cn.Length > 0 Then

                            For i As Int32 = 0 To zoneMngr.sources_cn.Length - 1

                                ' Only ids 1 to 100 are listed; other entries in sources_cn are
                                ' skipped and do not enter itemsList.
                                If zoneMngr.sources_cn(i).id < 101 AndAlso zoneMngr.sources_cn(i).id > 0 Then

                                    If showNeo.IsNeoPlus Then

                                        ' On NEO plus a bundle outside 1 to 255 shows as a blank
                                        ' cell, though its stream info is still looked up with the
                                        ' raw value.
                                        If zoneMngr.sources_cn(i).cn_bundle >= 1 And zoneMngr.sources_cn(i).cn_bundle <= 255 Then
                                            bundleCh = zoneMngr.sources_cn(i).cn_bundle.ToString
                                        Else
                                            bundleCh = ""
                                        End If

                                        ' When the stream lookup fails the detail column is blank;
                                        ' on success it uses the same AES67RxStreamDetailsFormat
                                        ' as hGui_GetAES67StreamInfo.
                                        If showNeo.DLLReference.fbGetAesStreamInfoAdv(zoneMngr.sources_cn(i).cn_bundle, neoMulticastAddr, neoChannelRunning, ptime) Then 'ADDRESS
                                            multicast = String.Format(My.Resources.StringResources.AES67RxStreamDetailsFormat, neoMulticastAddr, neoChannelRunning, ptime)
                                        Else
                                            multicast = String.Empty
                                        End If

                                    Else
                                        'Unique Variant                      
                                        bundleCh = zoneMngr.sources_cn(i).cn_bundle.ToString()
                                    End If

                                    ' The id is zero-padded to four digits, so 7 becomes "0007",
                                    ' and the channel is shown as its plain number. On a device
                                    ' that is not NEO plus, multicast stays empty.
                                    frmMain.viewProps.viewNeoCobranetSourcesList.pAddCnSourcesListEntry _
                                                                                (zoneMngr.sources_cn(i).id.ToString("0000"),
                                                                                zoneMngr.sources_cn(i).name,
                                                                                zoneMngr.sources_cn(i).desc,
                                                                                bundleCh, zoneMngr.sources_cn(i).cn_channel.ToString(),
                                                                                zoneMngr.sources_cn(i).fastLink,
                                                                                multicast)

                                    ' itemsList is keyed by the unpadded id, such as "7".
                                    ' Collection keys must be unique, so two entries with the same
                                    ' id raise an error that ends in errHand.
                                    itemsList.Add(zoneMngr.sources_cn(i).id.ToString(), zoneMngr.sources_cn(i).id.ToString())

                                End If

                            Next
                        End If

                        zoneMngr = Nothing
                        'Put again the retrieved data on the cobranet sources list view, and provides the NEO key
                        frmMain.viewProps.viewNeoCobranetSourcesList.pDataRefreshed(itemsList)
                        ' pDataRefreshed receives the keys of the rows just added, and the wait
                        ' dialog is hidden once the list has been rebuilt.
                        pHideWaitDialog()
                        itemsList.Clear()

                    End If
                End If
            End If

            ' The broadcast view is checked on every call whatever happened to the sources list,
            ' and only while it exists and is visible.
            If frmMain.viewProps.viewNeoCnBroadcast IsNot Nothing AndAlso _
               frmMain.viewProps.viewNeoCnBroadcast.fbIsVisible() Then

                Dim showDevKey As String = frmMain.viewProps.viewNeoCnBroadcast.fsGetShowItemKey()
                Dim showDev As IEquipment = Nothing
                Dim neoDll As NEO240EN = Nothing
                Dim maxSources As Integer = 0
                ' lNeoOs is the objective NEO and is used only in the edit-mode branch; the rows
                ' themselves come from the device named by the view key.
                Dim lNeoOs As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.OBJECTIVE)
                Dim neoPlus As Boolean = False
                Dim neoMulticastAddr As String = "0.0.0.0"

                ' Unlike the sources list, an empty key selects no device here, so neoDll stays
                ' Nothing and nothing is drawn. maxSources is the length of sources for a NEO or
                ' of liveSources for a NEOExtension, and it sets how many source rows follow.
                If showDevKey IsNot Nothing AndAlso showDevKey <> String.Empty Then
                    showDev = Sistema.getEquipment(showDevKey)

                    If showDev.GetType Is GetType(NEO) Then
                        neoDll = CType(showDev, NEO).DLLReference
                        maxSources = CType(showDev, NEO).DLLReference.NeoConfig.zm.sources.Length
                        neoPlus = CType(showDev, NEO).IsNeoPlus()
                    ElseIf showDev.GetType Is GetType(NEOExtension) Then
                        neoDll = CType(showDev, NEOExtension).DLLReference
                        maxSources = CType(showDev, NEOExtension).DLLReference.NeoConfig.zm_ex.liveSources.Length
                        neoPlus = CType(showDev, NEOExtension).IsNeoPlus()
                    End If

                End If


                If neoDll IsNot Nothing Then

                    ' While the user is editing broadcast values, the view is left alone.
                    ' get_OnDate is called on the objective NEO with the CN TX other-data version,
                    ' then the dialog is hidden and the mutex released here, because this early
                    ' exit skips the shared cleanup at the end.
                    If frmMain.viewProps.viewNeoCnBroadcast.fbIsInEditMode Then

                        'Not update the list if it's in edit mode.
                        lNeoOs.DLLReference.get_OnDate(NEO240EN.NEO_DATA_VERSIONS.NEO_CN_TX_STS_OTHER_DATA_VERSION)

                        pHideWaitDialog()
                        mutProcessingOther.ReleaseMutex()
                        Exit Sub  'If the program user is viewing the CN list don't refresh

                    End If


                    ' If neoUpdateOther is still set, because the sources list block did not
                    ' consume it, this call only marks the view dirty and clears the flag; the
                    ' rows are built on a later call.
                    If neoUpdateOther Then
                        frmMain.viewProps.viewNeoCnBroadcast.pNeedDataRefresh()
                        neoUpdateOther = False
                    Else
                        If frmMain.viewProps.viewNeoCnBroadcast.fbNeedDataRefresh Then
                            Dim itemsList As New Collection
                            Dim zoneMngr As NEO240EN.sT_ZONE_MANAGER
                            Dim zoneMngrEx As NEO240EN.sT_ZONE_MANAGER_EX
                            Dim value As String
                            Dim valueFriendlyName As String
                            ' lineNumb numbers the rows and serves both as the two-digit row label
                            ' and as the itemsList key. NEO layout: 01 enable, 02 private mode, 03
                            ' bundle, then on NEO plus 04 encryption and 05 SAP, then one row per
                            ' source.
                            Dim lineNumb As Byte = 1

                            If showDev.GetType Is GetType(NEO) Then

                                'NEO
                                zoneMngr = neoDll.NeoConfig.zm
                                ' Enabled with the dynamic flag shows HabilitacionDinamica, and
                                ' enabled without it shows HabilitacionPermanente. Disabled shows
                                ' Deshabilitado whatever the dynamic flag holds, matching the
                                ' mapping hGui_NeoCobranetEditBroadcastValues applies when saving.
                                value = String.Empty
                                valueFriendlyName = String.Empty

                                'Data Entry validation/evaluation
                                If zoneMngr.cnBroadcast.enable Then
                                    If zoneMngr.cnBroadcast.dinamic Then
                                        value = My.Resources.StringResources.HabilitacionDinamica
                                    Else
                                        value = My.Resources.StringResources.HabilitacionPermanente
                                    End If
                                Else
                                    value = My.Resources.StringResources.Deshabilitado
                                End If
                                frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.DifusionDeFuentesLocales, value, String.Empty)
                                itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                lineNumb += 1

                                If zoneMngr.cnBroadcast.privateMode Then
                                    value = My.Resources.StringResources.Habilitado
                                Else
                                    value = My.Resources.StringResources.Deshabilitado
                                End If

                                frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.ModoPrivado, value, String.Empty)
                                itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                lineNumb += 1

                                ' On NEO plus the bundle row is labelled as the AES67 stream id,
                                ' and its fourth column shows the stream IP from
                                ' fbGetAesStreamInfo. Otherwise it is a plain transmission bundle
                                ' row with an empty fourth column.
                                value = zoneMngr.cnBroadcast.bundle.ToString()
                                If neoPlus Then

                                    neoDll.fbGetAesStreamInfo(zoneMngr.cnBroadcast.bundle, neoMulticastAddr)
                                    neoMulticastAddr = My.Resources.StringResources.AES67TransmisionDireccionIPdeStream & ": " & neoMulticastAddr

                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.AES67IdStreamTransmision, value, neoMulticastAddr)

                                Else
                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.BundleDeTransmision, value, String.Empty)

                                End If

                                itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                'The multicast elements only available on NEO+ variant
                                If neoPlus Then
                                    lineNumb += 1

                                    If zoneMngr.cnBroadcast.encryptAudio Then
                                        value = My.Resources.StringResources.Habilitado
                                    Else
                                        value = My.Resources.StringResources.Deshabilitado
                                    End If

                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.AES67HabilitarEncriptacionDeAudioMELDAREL, value, String.Empty)

                                    itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                    lineNumb += 1

                                    If zoneMngr.cnBroadcast.sapAnnouncement Then
                                        value = My.Resources.StringResources.Habilitado
                                    Else
                                        value = My.Resources.StringResources.Deshabilitado
                                    End If

                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.AES67HabilitarAnuncioSAP, value, String.Empty)

                                    itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                End If

                                ' Source rows follow the header rows, and a source shows
                                ' Deshabilitado when its 1-based number appears in
                                ' cnBroadcast.disabledSources. Example on NEO plus: the headers
                                ' end at 05, so source 1 is row 06 and source 8 is row 13; without
                                ' NEO plus, source 1 is row 04.
                                For n As Integer = 1 To maxSources

                                    ' Array.IndexOf(Of Byte) compares n, taken as a Byte, against
                                    ' each stored source number.
                                    If Array.IndexOf(Of Byte)(zoneMngr.cnBroadcast.disabledSources, n) >= 0 Then
                                        value = My.Resources.StringResources.Deshabilitado
                                    Else
                                        value = My.Resources.StringResources.Habilitado
                                    End If

                                    ' Sources 6, 7 and 8 get fixed names (EMIC, MSG 1, MSG 2).
                                    ' Every other number is shown four-digit padded after the
                                    ' Entrada text, so source 3 appears with 0003.
                                    If n = 6 Then
                                        valueFriendlyName = My.Resources.StringResources.Entrada & " " & My.Resources.StringResources.EMIC
                                    ElseIf n = 7 Then
                                        valueFriendlyName = My.Resources.StringResources.Entrada & " " & My.Resources.StringResources.MSG & "1"

                                    ElseIf n = 8 Then
                                        valueFriendlyName = My.Resources.StringResources.Entrada & " " & My.Resources.StringResources.MSG & "2"
                                    Else
                                        valueFriendlyName = My.Resources.StringResources.Entrada & " " & n.ToString("0000")

                                    End If
                                    lineNumb += 1
                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), valueFriendlyName, value, String.Empty)

                                    itemsList.Add(lineNumb.ToString(), lineNumb.ToString())
                                Next

                                zoneMngr = Nothing
                            Else

                                'NEOEXT
                                zoneMngrEx = neoDll.NeoConfig.zm_ex
                                ' NEOExtension layout has no enable row: 01 private mode, 02
                                ' bundle, then on NEO plus 03 encryption and 04 SAP, then one live
                                ' source row per entry of liveSources.
                                value = String.Empty
                                lineNumb = 1

                                If zoneMngrEx.liveSourceTxPrivateMode Then
                                    value = My.Resources.StringResources.Habilitado
                                Else
                                    value = My.Resources.StringResources.Deshabilitado
                                End If
                                frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.ModoPrivado, value, String.Empty)
                                itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                lineNumb += 1
                                value = zoneMngrEx.liveSourceTxBundle.ToString()

                                If neoPlus Then
                                    ' A bundle of 0 shows no stream address here, whereas the NEO
                                    ' branch above always looks up and labels its bundle on NEO
                                    ' plus.
                                    If zoneMngrEx.liveSourceTxBundle = 0 Then
                                        neoMulticastAddr = String.Empty
                                    Else
                                        neoDll.fbGetAesStreamInfo(zoneMngrEx.liveSourceTxBundle, neoMulticastAddr)
                                        neoMulticastAddr = My.Resources.StringResources.AES67TransmisionDireccionIPdeStream & ": " & neoMulticastAddr
                                    End If
                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.AES67IdStreamTransmision, value, neoMulticastAddr)
                                Else
                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.BundleDeTransmision, value, String.Empty)
                                End If

                                itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                If neoPlus Then

                                    lineNumb += 1
                                    If zoneMngrEx.liveSourceTxAudioEncrypt Then
                                        value = My.Resources.StringResources.Habilitado
                                    Else
                                        value = My.Resources.StringResources.Deshabilitado
                                    End If
                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.AES67HabilitarEncriptacionDeAudioMELDAREL, value, String.Empty)
                                    itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                    lineNumb += 1
                                    If zoneMngrEx.liveSourceTxSapAnnouncement Then
                                        value = My.Resources.StringResources.Habilitado
                                    Else
                                        value = My.Resources.StringResources.Deshabilitado
                                    End If
                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.AES67HabilitarAnuncioSAP, value, String.Empty)
                                    itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                End If

                                ' Each live source row reads liveSources(n - 1).txDisabled, the
                                ' zero-based entry for source n, and is labelled with the plain
                                ' number. On NEO plus, source 2 is row 06.
                                For n As Integer = 1 To maxSources
                                    If zoneMngrEx.liveSources(n - 1).txDisabled Then
                                        value = My.Resources.StringResources.Deshabilitado
                                    Else
                                        value = My.Resources.StringResources.Habilitado
                                    End If

                                    lineNumb += 1
                                    frmMain.viewProps.viewNeoCnBroadcast.pAddCnBroadcastListEntry(String.Format("{0:00}", lineNumb), My.Resources.StringResources.FuenteLive & " " & n.ToString(), value, String.Empty)
                                    itemsList.Add(lineNumb.ToString(), lineNumb.ToString())

                                Next

                                zoneMngrEx = Nothing

                            End If

                            'Put again the retrieved data on the network source list view, and provides the NEO key

                            frmMain.viewProps.viewNeoCnBroadcast.pDataRefreshed(itemsList)
                            pHideWaitDialog()
                            itemsList.Clear()
                        End If
                    End If
                End If  'Chequeo de nulo.
            End If
        End If

        ' Normal end: hide the wait dialog and release the mutex taken at the start; this also
        ' runs when neither view was visible.
        pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()

        ' Leaving here keeps the normal path from falling into errHand and releasing the mutex a
        ' second time.
        Exit Sub
errHand:
        ' Error path: the same cleanup as the normal end, so a failed rebuild still gives up the
        ' mutex and clears the wait dialog.
        pHideWaitDialog()
        mutProcessingOther.ReleaseMutex()
    End Sub


End Module

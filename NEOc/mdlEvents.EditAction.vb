' Prepares the action editor for one event action. It turns the incoming id text into a byte and
' writes it into the action. Then, by the localized type and subtype labels, it checks the
' action's runtime type and gathers the lists from the active controller's configuration that the
' editor needs to choose from. These lists reach the editor as an Object array whose shape depends
' on the type: zones alone, sources with channel sources, parallel string arrays of installed
' actions, or rows describing GPIO pins and override outputs. Every configuration read goes
' through Sistema.getEquipmentNEO with the active-controller selection, and the override rows add
' the outputs of that controller's flexnet extensions after its own.
Partial Module mdlEvents

    ''' <summary>
    ''' Edits one action. id is the action's number as text, type and subtype are labels compared
    ''' with StringResources entries, and action is the action object that receives the id before
    ''' the editor opens. A type or subtype that matches no Case falls through without opening
    ''' anything.
    ''' </summary>
    Friend Sub hGui_EventsEditAction(id As String, type As String, subtype As String, action As Object)
        Dim idnum As Byte
        ' A missing or empty id becomes 0. Any other text goes through CByte, so it must convert
        ' to a number from 0 to 255, otherwise the conversion throws before any editor opens.
        If id Is Nothing Or id = String.Empty Then
            idnum = 0
        Else
            idnum = CByte(id)
        End If
        ' Set late-bound on the Object parameter, so the action must expose a member named id. The
        ' same idnum is also passed to the editor as its first argument.
        action.id = idnum
        ' The cases are resource strings, so type must hold exactly the text the current resources
        ' return for that label.
        Select Case type
            Case My.Resources.StringResources.NivelDeVolumen
                ' Each CType in this Select checks the runtime type and throws
                ' InvalidCastException when the action is not the expected structure. The result
                ' is stored back into the Object variable, so action stays late-bound.
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Volume)
                ' A zone-scoped action gets the zone list alone. Any other subtype gets two lists,
                ' the plain sources followed by sources_cn, in that order.
                If subtype = My.Resources.StringResources.Zona Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                  New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                  New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources,
                                                                                                Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn})
                End If
            ' Volume change and mute follow the same zone-or-sources rule as volume level and
            ' differ only in the structure they check.
            Case My.Resources.StringResources.CambioDeVolumen
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Volume_Incr)
                If subtype = My.Resources.StringResources.Zona Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                  New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                  New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources,
                                                                                                Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn})
                End If
            Case My.Resources.StringResources.Mute
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Mute)
                If subtype = My.Resources.StringResources.Zona Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                  New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                  New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources,
                                                                                                Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn})
                End If
            ' Evacuation, alert and emergency actions for zones ignore subtype and pass only the
            ' zone list.
            Case My.Resources.StringResources.AccionEVACzonal
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Evac_Zone)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                              New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones})
            Case My.Resources.StringResources.AccionALERTzonal
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Alert_Zone)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                              New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones})
            Case My.Resources.StringResources.AccionEMGzonal
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Set_Zone_EMG)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                              New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones})
            ' External fault and the command kinds take nothing from the configuration, so the
            ' editor gets Nothing as its context.
            Case My.Resources.StringResources.AccionErrorExterno
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Set_External_Fault)
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, Nothing)
            Case My.Resources.StringResources.Comando
                ' Only UDP and the two RS-485 port labels open an editor. Any other command
                ' subtype leaves the method without opening one.
                Select Case subtype
                    Case My.Resources.StringResources.UDP
                        action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Command_UDP)
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, Nothing)
                    Case My.Resources.StringResources.RS4851puertoPA, My.Resources.StringResources.RS4851puertoVA
                        action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Command_RS485)
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, Nothing)
                End Select
            ' Delay is only type-checked here, and no editor call follows in this case.
            Case My.Resources.StringResources.Retardo
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Delay)
            Case My.Resources.StringResources.EjecutarAcciones
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Execute_Other_Actions)
                ' With installed actions, the editor receives four arrays indexed alike: the type
                ' label, subtype label and argument text of each action, then the raw installed
                ' array itself. With no installed array it receives Nothing.
                If Not Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.aInstalled Is Nothing Then
                    Dim aTypes() As String = Nothing
                    Dim aSubtypes() As String = Nothing
                    Dim aIds() As String = Nothing
                    ' Sized from the installed count, so an empty installed array gives
                    ' zero-length arrays (upper bound -1) and the loop does not run.
                    ReDim aTypes(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.aInstalled.Length - 1)
                    ReDim aSubtypes(aTypes.Length - 1)
                    ReDim aIds(aTypes.Length - 1)
                    For i As Integer = 0 To aTypes.Length - 1
                        ' Each installed entry is decoded once, and that decoded object feeds all
                        ' three fsGetAction helpers for index i.
                        Dim decodedAction As Object = MELDAREL.Device.NEO240EN.fDecodeAction(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.aInstalled(i))
                        aTypes(i) = fsGetActionType(decodedAction)
                        aSubtypes(i) = fsGetActionSubtype(decodedAction)
                        aIds(i) = fsGetActionArgument(decodedAction)
                    Next i
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, New Object() {aTypes, aSubtypes, aIds, Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.events.aInstalled})
                Else
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, Nothing)
                End If
            Case My.Resources.StringResources.GPIO
                ' Starts empty and is only resized and sent when the controller has a gpio array,
                ' so a controller without one opens no editor for GPIO.
                Dim GPIOs() As stGPIO_INFO = {}
                Dim equipment As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_GPIO)
                If Not equipment.DLLReference.NeoConfig.ioPins.gpio Is Nothing Then
                    ReDim GPIOs(equipment.DLLReference.NeoConfig.ioPins.gpio.Length - 1)
                    For i As Integer = 0 To equipment.DLLReference.NeoConfig.ioPins.gpio.Length - 1
                        With GPIOs(i)
                            ' Rows are numbered from 1: pin index 0 gives id 01 and label G01, and
                            ' a controller Id of 7 gives device text 0007 followed by its model.
                            .id = String.Format("{0:00}", i + 1)
                            .device = String.Format("{0:0000}", equipment.Id) & " " & equipment.Model
                            .label = "G" & String.Format("{0:00}", i + 1)
                            ' dirOutput and activationValue are shown as the Salida/Entrada and
                            ' Alto/Bajo resource strings.
                            If equipment.DLLReference.NeoConfig.ioPins.gpio(i).dirOutput Then
                                .direction = My.Resources.StringResources.Salida
                            Else
                                .direction = My.Resources.StringResources.Entrada
                            End If
                            If equipment.DLLReference.NeoConfig.ioPins.gpio(i).activationValue Then
                                .activation = My.Resources.StringResources.Alto
                            Else
                                .activation = My.Resources.StringResources.Bajo
                            End If
                            ' Triggers take precedence: when a pin has a triggers array, only the
                            ' triggers are listed. Its actions are shown only when triggers is
                            ' Nothing. An empty but non-Nothing array still yields the label with
                            ' an empty list after it.
                            If equipment.DLLReference.NeoConfig.ioPins.gpio(i).triggers Is Nothing Then
                                If equipment.DLLReference.NeoConfig.ioPins.gpio(i).actions Is Nothing Then
                                    .usedBy = String.Empty
                                Else
                                    .usedBy = My.Resources.StringResources.Acciones & ": " & String.Join(", ", equipment.DLLReference.NeoConfig.ioPins.gpio(i).actions)
                                End If
                            Else
                                .usedBy = My.Resources.StringResources.Disparadores & ": " & String.Join(", ", equipment.DLLReference.NeoConfig.ioPins.gpio(i).triggers)
                            End If
                        End With
                    Next i
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, New Object() {GPIOs})
                End If
            Case My.Resources.StringResources.Override
                ' Override rows list each output of the controller first, then the outputs of each
                ' flexnet extension. One running counter, ov_count, numbers them, so numbers
                ' continue across devices.
                Dim OVs() As stOVERRIDE_INFO = {}
                Dim equipment As NEO = Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
                Dim ov_total As Integer = 0
                Dim ov_count As Integer = 0
                Dim ov_zone_ID As Integer = 0
                ' Override actions are checked as the same GPIO action structure used by the GPIO
                ' case.
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_GPIO)
                If Not equipment.DLLReference.NeoConfig.ioPins.ov Is Nothing Then
                    ' The row count comes from deviceInfo.outputsCount, not from the length of ov,
                    ' so ov must hold at least that many entries. An outputsCount of 0 leaves OVs
                    ' empty.
                    ov_total = equipment.DLLReference.NeoConfig.deviceInfo.outputsCount
                    ReDim OVs(ov_total - 1)
                    For i As Integer = 0 To ov_total - 1
                        ov_count += 1
                        With OVs(ov_count - 1)
                            ' For the controller's own outputs ov_count equals i + 1, so index 4
                            ' gives id 0005 and label OV0005.
                            .id = String.Format("{0:0000}", ov_count)
                            .device = String.Format("{0:0000}", equipment.Id) & " " & equipment.Model
                            .label = "OV" & String.Format("{0:0000}", ov_count)
                            ov_zone_ID = equipment.DLLReference.NeoConfig.ioPins.ov(i).zoneId
                            ' zoneId is 1-based into zm.zones: zoneId 3 shows 0003 and the name of
                            ' zones(2). A zoneId of 0 or past the last zone shows an empty zone.
                            If ov_zone_ID > 0 And ov_zone_ID <= equipment.DLLReference.NeoConfig.zm.zones.Length Then
                                .zone = String.Format("{0:0000}", ov_zone_ID) & " " & equipment.DLLReference.NeoConfig.zm.zones(ov_zone_ID - 1).name
                            Else
                                .zone = String.Empty
                            End If
                            ' Nothing and an empty actions array both give an empty usedBy, so no
                            ' bare label appears.
                            If equipment.DLLReference.NeoConfig.ioPins.ov(i).actions Is Nothing Then
                                .usedBy = String.Empty
                            ElseIf equipment.DLLReference.NeoConfig.ioPins.ov(i).actions.Length = 0 Then
                                .usedBy = String.Empty
                            Else
                                .usedBy = My.Resources.StringResources.Acciones & ": " & String.Join(", ", equipment.DLLReference.NeoConfig.ioPins.ov(i).actions)
                            End If
                        End With
                    Next i
                End If
                ' Extension outputs are appended after the controller's. With 8 controller outputs
                ' and a first extension of 4, the extension rows become OV0009 to OV0012, while
                ' ov(0) to ov(3) are read from the extension's own configuration. If the
                ' controller has no ov array, numbering here starts at 1.
                If Not equipment.DLLReference.NeoConfig.flexnetSlaves Is Nothing Then
                    For ext As Integer = 0 To equipment.DLLReference.NeoConfig.flexnetSlaves.Length - 1
#Disable Warning BC42016 ' Conversión de "Integer" a "Byte".
                        ov_total = OVs.Length + equipment.DLLReference.NeoConfig.flexnetSlaves(ext).outputsCount
#Enable Warning BC42016 ' Conversión de "Integer" a "Byte".
                        ' The new size is the current row count plus this extension's outputs, and
                        ' ReDim Preserve keeps the rows already filled.
                        ReDim Preserve OVs(ov_total - 1)
                        ' The extension is found by the flexnet id stored in the controller's
                        ' slave list. Its id and model label the rows, and its ioPins.ov supplies
                        ' the zone ids.
                        Dim extension As NEOExtension = Sistema.getEquipmentNEOextensionByFlexnetId(equipment.DLLReference.NeoConfig.flexnetSlaves(ext).id)
                        For i As Integer = 0 To equipment.DLLReference.NeoConfig.flexnetSlaves(ext).outputsCount - 1
                            ov_count += 1
                            With OVs(ov_count - 1)
                                .id = String.Format("{0:0000}", ov_count)
                                .device = String.Format("{0:0000}", extension.id) & " " & extension.Model
                                .label = "OV" & String.Format("{0:0000}", ov_count)
                                ov_zone_ID = extension.DLLReference.NeoConfig.ioPins.ov(i).zoneId
                                ' Zone ids of extension outputs are resolved against the
                                ' controller's zone list, not the extension's.
                                If ov_zone_ID > 0 And ov_zone_ID <= equipment.DLLReference.NeoConfig.zm.zones.Length Then
                                    .zone = String.Format("{0:0000}", ov_zone_ID) & " " & equipment.DLLReference.NeoConfig.zm.zones(ov_zone_ID - 1).name
                                Else
                                    .zone = String.Empty
                                End If
                                ' Extension rows take no per-output actions list here; usage is
                                ' rebuilt by scanning the controller's installed actions.
                                .usedBy = String.Empty
                                If equipment.DLLReference.NeoConfig.events.aInstalled Is Nothing Then
                                Else
                                    ' Each installed action with a payload is decoded, and only
                                    ' GPIO actions are examined. An action counts as using this
                                    ' output when its override array holds ov_count as a UShort,
                                    ' so override entries refer to the numbering shared by the
                                    ' controller and its extensions.
                                    For Each act As MELDAREL.Device.NEO240EN.sT_ACTION In equipment.DLLReference.NeoConfig.events.aInstalled
                                        If act.action IsNot Nothing Then
                                            Dim action_obj As Object = MELDAREL.Device.NEO240EN.fDecodeAction(act)
                                            If action_obj.GetType Is GetType(MELDAREL.Device.NEO240EN.sT_Action_GPIO) Then
                                                Dim gpio_action As MELDAREL.Device.NEO240EN.sT_Action_GPIO = CType(action_obj, MELDAREL.Device.NEO240EN.sT_Action_GPIO)
                                                If Not gpio_action.override Is Nothing Then
                                                    If Array.IndexOf(gpio_action.override, CUShort(ov_count)) >= 0 Then
                                                        ' Action ids are joined with a comma and a space, so
                                                        ' matches from actions 3 and 5 give 3, 5.
                                                        If .usedBy <> String.Empty Then
                                                            .usedBy &= ", "
                                                        End If
                                                        .usedBy &= gpio_action.id.ToString
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' The Acciones label is added only after at least one match;
                                    ' otherwise usedBy stays empty.
                                    If .usedBy <> String.Empty Then
                                        .usedBy = My.Resources.StringResources.Acciones & ": " & .usedBy
                                    End If
                                End If
                            End With
                        Next i
                    Next ext
                End If
                ' Unlike the GPIO case, this call happens even when no outputs were found, passing
                ' an empty array.
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, New Object() {OVs})
            Case My.Resources.StringResources.Mensaje
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Play_Msg)
                ' Offline, audioRecords is passed as it stands and may be Nothing. Otherwise a
                ' missing list is replaced by a zero-length array, so the editor receives an
                ' array.
                If Sistema.WorkMode = Sys.WorkingMode.OFFLINE Then
                    clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                  New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.audioRecords})
                Else
                    If Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.audioRecords Is Nothing Then
                        Dim ar(-1) As MELDAREL.Device.NEO240EN.sT_AUDIO_RECORD
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action, New Object() {ar})
                    Else
                        clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                                      New Object() {Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.audioRecords})
                    End If
                End If
            Case My.Resources.StringResources.Rutar
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Route)
                ' Maps source id to name for the route editor. Dictionary.Add throws
                ' ArgumentException on a repeated id, so ids must be unique across the sources and
                ' the added channel sources.
                Dim sources As New Dictionary(Of Byte, String)
                ' zm.sources is read without a Nothing check, so it must exist; sources_cn is
                ' optional.
                For i As Integer = 0 To Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources.Length - 1
                    sources.Add(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources(i).id,
                                      Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources(i).name)
                Next i
                If Not Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn Is Nothing Then
                    For i As Integer = 0 To Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn.Length - 1
                        ' Only channel sources that are permanent and not hidden are offered. Not
                        ' binds tighter than And, so this reads (Not hidden) And permanent.
                        If Not Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn(i).hidden And Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn(i).permanent Then
                            sources.Add(Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn(i).id,
                                              Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.sources_cn(i).name)
                        End If
                    Next i
                End If
                ' The route editor context is the source dictionary followed by the zone list.
                clsNEOcGUI.frmMain.viewProps.viewActionList.pOpenActionEditor(idnum, type, subtype, action,
                                                                              New Object() {sources,
                                                                                            Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER).DLLReference.NeoConfig.zm.zones})
            ' Undo changes, start emergency and stop emergency only pass the type check, and the
            ' method ends without opening an editor for them.
            Case My.Resources.StringResources.DeshacerCambios
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Undo_Changes)
            Case My.Resources.StringResources.IniciarEmergencia
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Enter_EMG)
            Case My.Resources.StringResources.DetenerEmergencia
                action = CType(action, MELDAREL.Device.NEO240EN.sT_Action_Exit_EMG)
        End Select
    End Sub

End Module

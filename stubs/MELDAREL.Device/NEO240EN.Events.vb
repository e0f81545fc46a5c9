' Stand-in for the device library (see NEO240EN.vb): the event manager — triggers, conditions,
' actions and events kept in NeoConfig.events, the byte forms of triggers and actions (this
' stand-in's own: a type byte then the arguments), edit mode, export and import.
Imports System.IO

Namespace MELDAREL.Device
    Partial Public Class NEO240EN

        Private _eventsBeforeEdit As Byte()
        Public ReadOnly Property EventManagerEditModeActive As Boolean
            Get
                Return _eventsBeforeEdit IsNot Nothing
            End Get
        End Property

        Public Sub EventManagerActivateSubscription(Optional period As Integer = 0)
        End Sub
        Public Sub EventManagerCancelSubscription()
        End Sub

        Public Sub sEventManagerEnterEditorMode()
            _eventsBeforeEdit = fbSerialize(NeoConfig)
            fcSet(Nothing, "system_events_config edit mode")
        End Sub

        ''' <summary>Leaves edit mode keeping the changes (confirm) or going back to the values before it.</summary>
        Public Function foEventManagerExitEditorMode(confirm As Boolean) As Collection
            If _eventsBeforeEdit Is Nothing Then Return Result(NEO_RESULT.OK)
            Dim before As sNEO240EN_EVENTS_STATUS = fDeserialize(_eventsBeforeEdit).events
            _eventsBeforeEdit = Nothing
            Return fcSet(Sub()
                             If Not confirm Then NeoConfig.events = before
                         End Sub, "system_events_config " & If(confirm, "confirmed", "discarded"))
        End Function

#Region "Actions: byte form"
        Private Enum ACT As Byte
            VOL = 1
            VOL_INCR
            MUTE
            RS485
            UDP
            GPIO
            GPIO_OVERRIDE
            EXT_FAULT
            PLAY_MSG
            ROUTE
            EXE_OTHERS
            DELAY
            ENTER_EMG
            EXIT_EMG
            UNDO
            EVAC_ZONE
            ALERT_ZONE
            ZONE_EMG
        End Enum

        ''' <summary>A list of ids in an action (Nothing allowed).</summary>
        Private Class IdList
            Public ids As UShort()
            Public Sub New(ids As UShort())
                Me.ids = ids
            End Sub
        End Class

        ''' <summary>Bytes of the values given: Boolean, Byte, Short, UShort, Long, String, Byte() (length first), IdList.</summary>
        Private Shared Function fbPack(first As Byte, parts As Object()) As Byte()
            Using ms As New MemoryStream, w As New BinaryWriter(ms)
                w.Write(first)
                For Each o As Object In parts
                    If TypeOf o Is IdList Then
                        pWriteIds(w, CType(o, IdList).ids)
                    ElseIf TypeOf o Is Byte() Then
                        w.Write(CType(o, Byte()).Length)
                        w.Write(CType(o, Byte()))
                    Else
                        w.Write(o)
                    End If
                Next
                w.Flush()
                Return ms.ToArray()
            End Using
        End Function

        Private Shared Function fbAction(type As ACT, ParamArray parts As Object()) As Byte()
            Return fbPack(type, parts)
        End Function

        ''' <summary>A list of ids: count (&HFFFF = none) then the ids.</summary>
        Private Shared Sub pWriteIds(w As BinaryWriter, ids As IEnumerable(Of UShort))
            If ids Is Nothing Then w.Write(UShort.MaxValue) : Return
            w.Write(CUShort(ids.Count))
            For Each i In ids : w.Write(i) : Next
        End Sub
        Private Shared Function fReadIds(r As BinaryReader) As UShort()
            Dim n As UShort = r.ReadUInt16()
            If n = UShort.MaxValue Then Return Nothing
            Dim l(n - 1) As UShort
            For i As Integer = 0 To n - 1 : l(i) = r.ReadUInt16() : Next
            Return l
        End Function
        Private Shared Function fsIds(prefix As String, ids As UShort()) As String
            Return If(ids Is Nothing, "", prefix & String.Join("," & prefix, ids))
        End Function

        Public Shared Function fBuildActionVol(vol As Short, sources As UShort(), zones As UShort()) As Byte()
            Return fbAction(ACT.VOL, vol, New IdList(sources), New IdList(zones))
        End Function
        Public Shared Function fBuildActionVolIncr(incr As Short, sources As UShort(), zones As UShort()) As Byte()
            Return fbAction(ACT.VOL_INCR, incr, New IdList(sources), New IdList(zones))
        End Function
        Public Shared Function fBuildActionMute(mute As Boolean, sources As UShort(), zones As UShort()) As Byte()
            Return fbAction(ACT.MUTE, mute, New IdList(sources), New IdList(zones))
        End Function
        Public Shared Function fBuildAction485Cmd(cmd As String, Optional portVa As Boolean = False) As Byte()
            Return fbAction(ACT.RS485, portVa, True, If(cmd, ""))
        End Function
        Public Shared Function fBuildAction485Cmd(cmd As Byte(), Optional portVa As Boolean = False) As Byte()
            Return fbAction(ACT.RS485, portVa, False, cmd)
        End Function
        Public Shared Function fBuildActionUDPCmd(port As UShort, ip As String, cmd As String) As Byte()
            Return fbAction(ACT.UDP, port, If(ip, ""), True, If(cmd, ""))
        End Function
        Public Shared Function fBuildActionUDPCmd(port As UShort, ip As String, cmd As Byte()) As Byte()
            Return fbAction(ACT.UDP, port, If(ip, ""), False, cmd)
        End Function
        Public Shared Function fBuildActionSetGPIO(value As Boolean, gpios As UShort()) As Byte()
            Return fbAction(ACT.GPIO, value, New IdList(gpios))
        End Function
        Public Shared Function fBuildActionSetGPIO_Override(value As Boolean, ovs As UShort()) As Byte()
            Return fbAction(ACT.GPIO_OVERRIDE, value, New IdList(If(ovs, New UShort() {})))
        End Function
        Public Shared Function fBuildActionSetExternalFault(enable As Boolean, errors As UShort()) As Byte()
            Return fbAction(ACT.EXT_FAULT, enable, New IdList(errors))
        End Function
        Public Shared Function fBuildActionPlayMsg(msgId As String, repetitions As UShort, slot As Byte) As Byte()
            Return fbAction(ACT.PLAY_MSG, If(msgId, ""), repetitions, slot)
        End Function
        Public Shared Function fBuildActionRoute(source As UShort, zones As UShort()) As Byte()
            Return fbAction(ACT.ROUTE, source, New IdList(zones))
        End Function
        Public Shared Function fBuildActionExeOtherActions(actions As UShort()) As Byte()
            Return fbAction(ACT.EXE_OTHERS, New IdList(actions))
        End Function
        Public Shared Function fBuildActionDelay(hours As Byte, minutes As Byte, seconds As Byte) As Byte()
            Return fbAction(ACT.DELAY, hours, minutes, seconds)
        End Function
        Public Shared Function fBuildActionEnterEMG() As Byte()
            Return fbAction(ACT.ENTER_EMG)
        End Function
        Public Shared Function fBuildActionExitEMG() As Byte()
            Return fbAction(ACT.EXIT_EMG)
        End Function
        Public Shared Function fBuildActionUndoChanges() As Byte()
            Return fbAction(ACT.UNDO)
        End Function
        Public Shared Function fBuildActionEvacZone(enable As Boolean, zones As UShort()) As Byte()
            Return fbAction(ACT.EVAC_ZONE, enable, New IdList(zones))
        End Function
        Public Shared Function fBuildActionAlertZone(enable As Boolean, zones As UShort()) As Byte()
            Return fbAction(ACT.ALERT_ZONE, enable, New IdList(zones))
        End Function
        Public Shared Function fBuildActionSetZoneEMG(enable As Boolean, zones As UShort()) As Byte()
            Return fbAction(ACT.ZONE_EMG, enable, New IdList(zones))
        End Function

        Private Shared Function fsOnOff(b As Boolean) As String
            Return If(b, "ON", "OFF")
        End Function

        ''' <summary>The action of an installed action as its structure (sT_Action_*), with the text to show in info
        ''' and the installed action's name and description.</summary>
        Public Shared Function fDecodeAction(a As sT_ACTION) As Object
            Dim x As Object = foDecodeActionArgs(a)
            If x IsNot Nothing Then
                x.name = a.name
                x.desc = a.desc
            End If
            Return x
        End Function

        Private Shared Function foDecodeActionArgs(a As sT_ACTION) As Object
            If a.action Is Nothing OrElse a.action.Length = 0 Then Return Nothing
            Using r As New BinaryReader(New MemoryStream(a.action))
                Select Case CType(r.ReadByte(), ACT)
                    Case ACT.VOL
                        Dim x As New sT_Action_Volume With {.id = a.id, .vol = r.ReadInt16(), .sources = fReadIds(r), .zones = fReadIds(r)}
                        x.info = x.vol & " dB " & fsIds("S", x.sources) & fsIds("Z", x.zones)
                        Return x
                    Case ACT.VOL_INCR
                        Dim x As New sT_Action_Volume_Incr With {.id = a.id, .vol_incr = r.ReadInt16(), .sources = fReadIds(r), .zones = fReadIds(r)}
                        x.info = x.vol_incr.ToString("+0;-0") & " dB " & fsIds("S", x.sources) & fsIds("Z", x.zones)
                        Return x
                    Case ACT.MUTE
                        Dim x As New sT_Action_Mute With {.id = a.id, .mute = r.ReadBoolean(), .sources = fReadIds(r), .zones = fReadIds(r)}
                        x.info = fsOnOff(x.mute) & " " & fsIds("S", x.sources) & fsIds("Z", x.zones)
                        Return x
                    Case ACT.RS485
                        Dim x As New sT_Action_Command_RS485 With {.id = a.id, .portVa = r.ReadBoolean(), .is_text_cmd = r.ReadBoolean()}
                        If x.is_text_cmd Then x.cmd_text = r.ReadString() : x.info = x.cmd_text Else x.cmd_bin = r.ReadBytes(r.ReadInt32()) : x.info = BitConverter.ToString(x.cmd_bin).Replace("-", " ")
                        Return x
                    Case ACT.UDP
                        Dim x As New sT_Action_Command_UDP With {.id = a.id, .port = r.ReadUInt16(), .ip = r.ReadString(), .is_text_cmd = r.ReadBoolean()}
                        If x.is_text_cmd Then x.cmd_text = r.ReadString() : x.info = x.cmd_text Else x.cmd_bin = r.ReadBytes(r.ReadInt32()) : x.info = BitConverter.ToString(x.cmd_bin).Replace("-", " ")
                        x.info = x.ip & ":" & x.port & " " & x.info
                        Return x
                    Case ACT.GPIO, ACT.GPIO_OVERRIDE
                        Dim ov As Boolean = a.action(0) = ACT.GPIO_OVERRIDE
                        Dim x As New sT_Action_GPIO With {.id = a.id, .value = r.ReadBoolean()}
                        If ov Then x.override = fReadIds(r) Else x.gpio = fReadIds(r)
                        x.info = fsOnOff(x.value) & " " & If(ov, fsIds("OV", x.override), fsIds("G", x.gpio))
                        Return x
                    Case ACT.EXT_FAULT
                        Dim x As New sT_Action_Set_External_Fault With {.id = a.id, .enable = r.ReadBoolean(), .errors = fReadIds(r)}
                        x.info = fsOnOff(x.enable) & " " & fsIds("E", x.errors)
                        Return x
                    Case ACT.PLAY_MSG
                        Dim x As New sT_Action_Play_Msg With {.id = a.id, .msgId = r.ReadString(), .repetitions = r.ReadUInt16(), .playerSlot = r.ReadByte()}
                        x.loopMode = x.repetitions = 0
                        x.info = x.msgId & " x" & If(x.loopMode, "∞", x.repetitions.ToString)
                        Return x
                    Case ACT.ROUTE
                        Dim x As New sT_Action_Route With {.id = a.id, .source = r.ReadUInt16(), .zones = fReadIds(r)}
                        x.info = "S" & x.source & " → " & fsIds("Z", x.zones)
                        Return x
                    Case ACT.EXE_OTHERS
                        Dim x As New sT_Action_Execute_Other_Actions With {.id = a.id, .actions = fReadIds(r)}
                        x.info = fsIds("A", x.actions)
                        Return x
                    Case ACT.DELAY
                        Dim x As New sT_Action_Delay With {.id = a.id, .action = a.action, .hours = r.ReadByte(), .minutes = r.ReadByte(), .seconds = r.ReadByte()}
                        x.info = String.Format("{0:00}:{1:00}:{2:00}", x.hours, x.minutes, x.seconds)
                        Return x
                    Case ACT.ENTER_EMG
                        Return New sT_Action_Enter_EMG With {.id = a.id, .info = "EMG ON"}
                    Case ACT.EXIT_EMG
                        Return New sT_Action_Exit_EMG With {.id = a.id, .info = "EMG OFF"}
                    Case ACT.UNDO
                        Return New sT_Action_Undo_Changes With {.id = a.id, .info = String.Empty}
                    Case ACT.EVAC_ZONE
                        Dim x As New sT_Action_Evac_Zone With {.id = a.id, .enable = r.ReadBoolean(), .zones = fReadIds(r)}
                        x.info = fsOnOff(x.enable) & " " & fsIds("Z", x.zones)
                        Return x
                    Case ACT.ALERT_ZONE
                        Dim x As New sT_Action_Alert_Zone With {.id = a.id, .enable = r.ReadBoolean(), .zones = fReadIds(r)}
                        x.info = fsOnOff(x.enable) & " " & fsIds("Z", x.zones)
                        Return x
                    Case ACT.ZONE_EMG
                        Dim x As New sT_Action_Set_Zone_EMG With {.id = a.id, .enable = r.ReadBoolean(), .zones = fReadIds(r)}
                        x.info = fsOnOff(x.enable) & " " & fsIds("Z", x.zones)
                        Return x
                End Select
            End Using
            Return Nothing
        End Function
#End Region

#Region "Triggers: byte form"
        ''' <summary>"code" = the trigger's kind letter (the id is added when installed), "data" = the kind, then each
        ''' value it was built with, its type code first (fDecodeTrigger gives them back).</summary>
        Private Shared Function fcTrigger(code As String, ParamArray values As Object()) As Collection
            Dim c As New Collection
            c.Add(code, "code")
            Using ms As New MemoryStream, w As New BinaryWriter(ms)
                w.Write(CByte(AscW(code)))
                For Each v As Object In values
                    w.Write(CByte(Type.GetTypeCode(v.GetType())))
                    If TypeOf v Is Byte() Then
                        w.Write(CType(v, Byte()).Length)
                        w.Write(CType(v, Byte()))
                    ElseIf TypeOf v Is Date Then
                        w.Write(CDate(v).ToBinary())
                    Else
                        w.Write(v)
                    End If
                Next
                w.Flush()
                c.Add(ms.ToArray(), "data")
            End Using
            Return c
        End Function

        Public Shared Function fBuildTriggerInput(input As Byte, level As SByte) As Collection
            Return fcTrigger("I", input, level)
        End Function
        Public Shared Function fBuildTriggerCondition(condition As Byte) As Collection
            Return fcTrigger("C", condition)
        End Function
        ''' <summary>cmd: the text (ASCII) or the bytes (HEX) to receive.</summary>
        Public Shared Function fBuildTriggerUDP(cmd As Object) As Collection
            Return fcTrigger("U", cmd)
        End Function
        Public Shared Function fBuildTriggerRS485(cmd As Object, Optional portVa As Boolean = False) As Collection
            Return fcTrigger(If(portVa, "r", "R"), cmd)
        End Function
        Public Shared Function fBuildTriggerDateDOW(days As Byte()) As Collection
            If days Is Nothing Then Return Nothing
            Return fcTrigger("D", days)
        End Function
        Public Shared Function fBuildTriggerDateSingle(d As Date, everyYear As Boolean, everyMonth As Boolean, Optional unused As Boolean = False) As Collection
            Return fcTrigger("D", d, everyYear, everyMonth)
        End Function
        Public Shared Function fBuildTriggerDatePeriod(first As Date, last As Date, everyYear As Boolean, everyMonth As Boolean, Optional unused As Boolean = False) As Collection
            Return fcTrigger("D", first, last, everyYear, everyMonth)
        End Function
        Public Shared Function fBuildTriggerECI(input As UShort) As Collection
            Return fcTrigger("e", input)
        End Function
        ''' <summary>E: the end of the event's execution; V: its other states.</summary>
        Public Shared Function fBuildTriggerEvent(eventId As Byte, type As Byte) As Collection
            Return fcTrigger(If(type = ACTION_EVENT_TYPES.Finalitza_execucio, "E", "V"), eventId, type)
        End Function
        Public Shared Function fBuildTriggerGPIO(gpio As UShort, high As Boolean) As Collection
            Return fcTrigger("G", gpio, high)
        End Function
        Public Shared Function fBuildTriggerTime(h As Byte, m As Byte, s As Byte, Optional h2 As Byte = 0, Optional m2 As Byte = 0, Optional s2 As Byte = 0) As Collection
            Return fcTrigger("T", h, m, s, h2, m2, s2)
        End Function
        Public Shared Function fBuildTriggerZALROVIO(type As Byte, mic As Byte, button As Byte) As Collection
            Return fcTrigger("A", type, mic, button)
        End Function
        Public Shared Function fBuildTriggerSYS(sys As TRIGGER_SYS_TYPES, state As TRIGGER_ACTIVATION_TYPES) As Collection
            Return fcTrigger("S", CByte(sys), CByte(state))
        End Function
#End Region

        ''' <summary>An installed trigger described: the values it was built with and its kind and values as text (info).</summary>
        Public Shared Function fDecodeTrigger(t As sT_TRIGGER) As Object
            Dim values As New List(Of Object)
            Dim kind As Char = " "c
            If t.data IsNot Nothing AndAlso t.data.Length > 0 Then
                Using r As New BinaryReader(New MemoryStream(t.data))
                    kind = ChrW(r.ReadByte())
                    Do While r.BaseStream.Position < r.BaseStream.Length
                        Select Case CType(r.ReadByte(), TypeCode)
                            Case TypeCode.Boolean : values.Add(r.ReadBoolean())
                            Case TypeCode.Byte : values.Add(r.ReadByte())
                            Case TypeCode.SByte : values.Add(r.ReadSByte())
                            Case TypeCode.UInt16 : values.Add(r.ReadUInt16())
                            Case TypeCode.DateTime : values.Add(Date.FromBinary(r.ReadInt64()))
                            Case TypeCode.String : values.Add(r.ReadString())
                            Case Else : values.Add(r.ReadBytes(r.ReadInt32()))
                        End Select
                    Loop
                End Using
            End If
            Dim names As String() = {"INPUT", "CONDITION", "UDP", "RS485 PA", "RS485 VA", "DATE", "EVENT END", "EVENT", "ECI", "GPIO", "TIME", "ZALROVIO", "SYS"}
            Dim k As Integer = "ICURrDEVeGTAS".IndexOf(kind)
            Dim text As IEnumerable(Of String) = values.Select(Function(v) If(TypeOf v Is Byte(), BitConverter.ToString(CType(v, Byte())), If(TypeOf v Is Date, CDate(v).ToString("yyyy-MM-dd"), CStr(v))))
            Return New sT_TRIGGER_INFO With {.info = If(k < 0, "?", names(k)) & " " & String.Join(" ", text), .values = values.ToArray()}
        End Function

#Region "Installing triggers, conditions, actions, events"
        Private Shared Function fbFreeId(used As IEnumerable(Of Byte)) As Byte
            For i As Integer = 1 To 255
                If Not used.Contains(CByte(i)) Then Return CByte(i)
            Next
            Return 0
        End Function

        Private Function fcEvents(change As Action, item As String) As Collection
            Return fcSet(Sub()
                             change()
                             With NeoConfig.events
                                 .aCount = CByte(.aInstalled.Length) : .cCount = CByte(.cInstalled.Length)
                                 .eCount = CByte(.eInstalled.Length) : .tCount = CByte(.tInstalled.Length)
                             End With
                         End Sub, "system_events_config " & item)
        End Function

        Private Shared Function fcIdResult(r As Collection, id As Byte) As Collection
            If r("state") = NEO_RESULT.OK Then r.Add(id, "id")
            Return r
        End Function

        Public Function foSetAddTrigger(code As String, name As String, desc As String, data As Byte()) As Collection
            If String.IsNullOrEmpty(code) OrElse data Is Nothing Then Return fcBad()
            Dim id As Byte = fbFreeId(NeoConfig.events.tInstalled.Select(Function(t) t.id))
            If id = 0 Then Return fcBad()
            Return fcIdResult(fcEvents(Sub() NeoConfig.events.tInstalled = NeoConfig.events.tInstalled.Concat({New sT_TRIGGER With {.id = id, .code = code & id, .name = name, .desc = desc, .data = data}}).ToArray(), "trigger add " & code & id), id)
        End Function

        Public Function foSetEditTrigger(id As Byte, code As String, name As String, desc As String, data As Byte()) As Collection
            Dim i As Integer = fiFind(NeoConfig.events.tInstalled, Function(t) t.id = id)
            If i < 0 OrElse data Is Nothing Then Return fcBad()
            Return fcEvents(Sub() NeoConfig.events.tInstalled(i) = New sT_TRIGGER With {.id = id, .code = code & id, .name = name, .desc = desc, .data = data, .in_use = NeoConfig.events.tInstalled(i).in_use}, "trigger edit " & id)
        End Function

        Public Function foSetClearTrigger(code As String) As Collection
            Dim t As sT_TRIGGER = NeoConfig.events.tInstalled.FirstOrDefault(Function(x) x.code = code)
            If t.code Is Nothing OrElse NeoConfig.events.cInstalled.Any(Function(c) fbUsesTrigger(c.expr, code)) Then Return fcBad()
            Return fcEvents(Sub() NeoConfig.events.tInstalled = NeoConfig.events.tInstalled.Where(Function(x) x.code <> code).ToArray(), "trigger clear " & code)
        End Function

        Public Function foSetClearAllTriggers() As Collection
            If NeoConfig.events.cInstalled.Length > 0 Then Return fcBad()
            Return fcEvents(Sub() NeoConfig.events.tInstalled = New sT_TRIGGER() {}, "trigger clear all")
        End Function

        Private Shared Function fsTokens(expr As String) As String()
            Return System.Text.RegularExpressions.Regex.Split(expr, "[\s&|!()]+").Where(Function(s) s <> "").ToArray()
        End Function
        Private Shared Function fbUsesTrigger(expr As String, code As String) As Boolean
            Return expr IsNot Nothing AndAlso fsTokens(expr).Contains(code)
        End Function

        ''' <summary>An expression of installed trigger codes with &amp; | ! and balanced brackets.</summary>
        Public Function fCheckValidCondition(expr As String, isVA As Boolean) As Boolean
            If String.IsNullOrWhiteSpace(expr) Then Return False
            Dim depth As Integer = 0
            For Each ch As Char In expr
                If ch = "("c Then depth += 1
                If ch = ")"c Then depth -= 1
                If depth < 0 Then Return False
            Next
            If depth <> 0 Then Return False
            Dim codes As String() = NeoConfig.events.tInstalled.Select(Function(t) t.code).ToArray()
            Dim tokens As String() = fsTokens(expr)
            If tokens.Length = 0 OrElse Not tokens.All(Function(t) codes.Contains(t)) Then Return False
            ' operands and binary operators must alternate
            Return System.Text.RegularExpressions.Regex.IsMatch(System.Text.RegularExpressions.Regex.Replace(expr, "[A-Za-z]+\d+", "x").Replace(" ", "").Replace("!", "").Replace("(", "").Replace(")", ""), "^x([&|]x)*$")
        End Function

        Private Sub pMarkUse()
            With NeoConfig.events
                For k As Integer = 0 To .tInstalled.Length - 1
                    Dim code As String = .tInstalled(k).code
                    .tInstalled(k).in_use = .cInstalled.Any(Function(c) fbUsesTrigger(c.expr, code))
                Next
                For k As Integer = 0 To .cInstalled.Length - 1
                    Dim id As Byte = .cInstalled(k).id
                    .cInstalled(k).in_use = .eInstalled.Any(Function(e) e.cond_in = id OrElse e.cond_out = id)
                Next
                For k As Integer = 0 To .aInstalled.Length - 1
                    Dim id As Byte = .aInstalled(k).id
                    .aInstalled(k).in_use = .eInstalled.Any(Function(e) e.actions IsNot Nothing AndAlso e.actions.Contains(id))
                Next
            End With
        End Sub

        Public Function foSetAddCondition(expr As String, name As String, desc As String, isVA As Boolean) As Collection
            If Not fCheckValidCondition(expr, isVA) Then Return fcBad()
            Dim id As Byte = fbFreeId(NeoConfig.events.cInstalled.Select(Function(c) c.id))
            Return fcIdResult(fcEvents(Sub()
                                           NeoConfig.events.cInstalled = NeoConfig.events.cInstalled.Concat({New sT_CONDITION With {.id = id, .name = name, .desc = desc, .expr = expr}}).ToArray()
                                           pMarkUse()
                                       End Sub, "condition add " & id), id)
        End Function

        Public Function foSetEditCondition(id As Byte, expr As String, name As String, desc As String, isVA As Boolean) As Collection
            Dim i As Integer = fiFind(NeoConfig.events.cInstalled, Function(c) c.id = id)
            If i < 0 OrElse Not fCheckValidCondition(expr, isVA) Then Return fcBad()
            Return fcEvents(Sub()
                                NeoConfig.events.cInstalled(i).expr = expr
                                NeoConfig.events.cInstalled(i).name = name
                                NeoConfig.events.cInstalled(i).desc = desc
                                pMarkUse()
                            End Sub, "condition edit " & id)
        End Function

        Public Function foSetClearCondition(id As Byte) As Collection
            Dim i As Integer = fiFind(NeoConfig.events.cInstalled, Function(c) c.id = id)
            If i < 0 OrElse NeoConfig.events.cInstalled(i).in_use Then Return fcBad()
            Return fcEvents(Sub()
                                NeoConfig.events.cInstalled = NeoConfig.events.cInstalled.Where(Function(c) c.id <> id).ToArray()
                                pMarkUse()
                            End Sub, "condition clear " & id)
        End Function

        Public Function foSetClearAllConditions() As Collection
            If NeoConfig.events.eInstalled.Length > 0 Then Return fcBad()
            Return fcEvents(Sub()
                                NeoConfig.events.cInstalled = New sT_CONDITION() {}
                                pMarkUse()
                            End Sub, "condition clear all")
        End Function

        Public Function fCheckValidAction(id As UShort, Optional isVA As Boolean = False) As Boolean
            Return NeoConfig.events.aInstalled.Any(Function(a) a.id = id AndAlso a.action IsNot Nothing)
        End Function

        Public Function foSetAddAction(action As Byte(), name As String, desc As String) As Collection
            If fDecodeAction(New sT_ACTION With {.action = action}) Is Nothing Then Return fcBad()
            Dim id As Byte = fbFreeId(NeoConfig.events.aInstalled.Select(Function(a) a.id))
            Return fcIdResult(fcEvents(Sub() NeoConfig.events.aInstalled = NeoConfig.events.aInstalled.Concat({New sT_ACTION With {.id = id, .name = name, .desc = desc, .action = action}}).ToArray(), "action add " & id), id)
        End Function

        Public Function foSetEditAction(id As Byte, action As Byte(), name As String, desc As String) As Collection
            Dim i As Integer = fiFind(NeoConfig.events.aInstalled, Function(a) a.id = id)
            If i < 0 OrElse fDecodeAction(New sT_ACTION With {.action = action}) Is Nothing Then Return fcBad()
            Return fcEvents(Sub()
                                NeoConfig.events.aInstalled(i).action = action
                                NeoConfig.events.aInstalled(i).name = name
                                NeoConfig.events.aInstalled(i).desc = desc
                            End Sub, "action edit " & id)
        End Function

        Public Function foSetClearAction(id As Byte) As Collection
            Dim i As Integer = fiFind(NeoConfig.events.aInstalled, Function(a) a.id = id)
            If i < 0 OrElse NeoConfig.events.aInstalled(i).in_use Then Return fcBad()
            Return fcEvents(Sub() NeoConfig.events.aInstalled = NeoConfig.events.aInstalled.Where(Function(a) a.id <> id).ToArray(), "action clear " & id)
        End Function

        Public Function foSetClearAllActions() As Collection
            If NeoConfig.events.eInstalled.Length > 0 Then Return fcBad()
            Return fcEvents(Sub() NeoConfig.events.aInstalled = New sT_ACTION() {}, "action clear all")
        End Function

        Private Function fbEventArgsOk(condIn As Byte, condOut As Byte, actions As Byte()) As Boolean
            Dim conds As Byte() = NeoConfig.events.cInstalled.Select(Function(c) c.id).ToArray()
            Return conds.Contains(condIn) AndAlso (condOut = 0 OrElse conds.Contains(condOut)) AndAlso
                actions IsNot Nothing AndAlso actions.All(Function(a) fCheckValidAction(a))
        End Function

        Public Function foSetAddEvent(prio As Byte, condIn As Byte, condOut As Byte, ret As Byte, partialEvent As Boolean, undoChanges As Boolean, vaEvent As Boolean, evacSequence As Boolean, rememberTrig As Boolean, repetitions As Byte, toMin As Byte, toSec As Byte, actions As Byte(), name As String, desc As String, enabled As Boolean) As Collection
            If Not fbEventArgsOk(condIn, condOut, actions) OrElse toSec > 59 Then Return fcBad()
            Dim id As Byte = fbFreeId(NeoConfig.events.eInstalled.Select(Function(e) e.id))
            ' An event is in use while it runs (the program deletes none that is); this stand-in runs none.
            Dim ev As New sT_EVENT With {.id = id, .uiid = id, .prio = prio, .cond_in = condIn, .cond_out = condOut, .ret = ret, .partialEvent = partialEvent, .undoChanges = undoChanges, .vaEvent = vaEvent, .evacSequence = evacSequence,
                .rememberTrig = rememberTrig, .repetitions = repetitions, .to_min = toMin, .to_sec = toSec, .actions = CType(actions.Clone(), Byte()), .name = name, .desc = desc, .enabled = enabled}
            Return fcIdResult(fcEvents(Sub()
                                           NeoConfig.events.eInstalled = NeoConfig.events.eInstalled.Concat({ev}).ToArray()
                                           pMarkUse()
                                       End Sub, "event add " & id), id)
        End Function

        Public Function foSetEditEvent(id As Byte, prio As Byte, condIn As Byte, condOut As Byte, ret As Byte, partialEvent As Boolean, undoChanges As Boolean, vaEvent As Boolean, evacSequence As Boolean, rememberTrig As Boolean, repetitions As Byte, toMin As Byte, toSec As Byte, actions As Byte(), name As String, desc As String, enabled As Boolean) As Collection
            Dim i As Integer = fiFind(NeoConfig.events.eInstalled, Function(e) e.id = id)
            If i < 0 OrElse Not fbEventArgsOk(condIn, condOut, actions) OrElse toSec > 59 Then Return fcBad()
            Dim ev As New sT_EVENT With {.id = id, .uiid = NeoConfig.events.eInstalled(i).uiid, .prio = prio, .cond_in = condIn, .cond_out = condOut, .ret = ret, .partialEvent = partialEvent, .undoChanges = undoChanges, .vaEvent = vaEvent, .evacSequence = evacSequence,
                .rememberTrig = rememberTrig, .repetitions = repetitions, .to_min = toMin, .to_sec = toSec, .actions = CType(actions.Clone(), Byte()), .name = name, .desc = desc, .enabled = enabled, .in_use = NeoConfig.events.eInstalled(i).in_use}
            Return fcEvents(Sub()
                                NeoConfig.events.eInstalled(i) = ev
                                pMarkUse()
                            End Sub, "event edit " & id)
        End Function

        Public Function foSetEventEnable(enable As Boolean, id As Byte) As Collection
            Return foSetEventEnable(enable, New Byte() {id})
        End Function

        Public Function foSetEventEnable(enable As Boolean, ids As IEnumerable(Of Byte)) As Collection
            If ids Is Nothing OrElse ids.Any(Function(x) fiFind(NeoConfig.events.eInstalled, Function(e) e.id = x) < 0) Then Return fcBad()
            Return fcEvents(Sub()
                                For k As Integer = 0 To NeoConfig.events.eInstalled.Length - 1
                                    If ids.Contains(NeoConfig.events.eInstalled(k).id) Then NeoConfig.events.eInstalled(k).enabled = enable
                                Next
                            End Sub, "event enable " & enable & " " & String.Join(",", ids))
        End Function

        Public Function foSetClearEvent(id As Byte) As Collection
            If fiFind(NeoConfig.events.eInstalled, Function(e) e.id = id) < 0 Then Return fcBad()
            Return fcEvents(Sub()
                                NeoConfig.events.eInstalled = NeoConfig.events.eInstalled.Where(Function(e) e.id <> id).ToArray()
                                pMarkUse()
                            End Sub, "event clear " & id)
        End Function

        Public Function foSetClearAllEvents() As Collection
            Return fcEvents(Sub()
                                NeoConfig.events.eInstalled = New sT_EVENT() {}
                                pMarkUse()
                            End Sub, "event clear all")
        End Function

        Public Function foSetEventsFactoryReset() As Collection
            Return fcEvents(Sub() NeoConfig.events = fDefaultConfig(NeoConfig.deviceInfo.modelCode).events, "factory reset")
        End Function
#End Region

#Region "Export and import"
        Private Shared ReadOnly EventsSerializer As New Xml.Serialization.XmlSerializer(GetType(sNEO240EN_EVENTS_STATUS))

        ''' <summary>Writes the event manager (triggers, conditions, actions, events) to a file.</summary>
        Public Function fEncodeOfflineEventManager(file As String) As Collection
            Try
                Using f As New FileStream(file, FileMode.Create)
                    EventsSerializer.Serialize(f, NeoConfig.events)
                End Using
                Return Result(NEO_RESULT.OK)
            Catch ex As Exception
                Return Result(NEO_RESULT.WARNING_ERR_INVALID_FILE_PATH)
            End Try
        End Function

        ''' <summary>Reads a file written by fEncodeOfflineEventManager into this configuration.</summary>
        Public Function fDecodeOfflineEventManager(file As String) As Collection
            Dim ev As sNEO240EN_EVENTS_STATUS
            Try
                Using f As New FileStream(file, FileMode.Open, FileAccess.Read)
                    ev = CType(EventsSerializer.Deserialize(f), sNEO240EN_EVENTS_STATUS)
                End Using
            Catch ex As Exception
                Return Result(NEO_RESULT.ERR_NEO240EN_COMM_NOT_ALLOWED_FORMAT)
            End Try
            Return fcEvents(Sub()
                                NeoConfig.events = ev
                                pMarkUse()
                            End Sub, "import")
        End Function

        Public Function foExportEventConfiguration(file As String) As Collection
            Return fEncodeOfflineEventManager(file)
        End Function

        Public Function foImportEventConfiguration(file As String) As Collection
            Return fDecodeOfflineEventManager(file)
        End Function
#End Region

    End Class
End Namespace

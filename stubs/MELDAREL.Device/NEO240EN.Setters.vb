' Stand-in for the device library (see NEO240EN.vb): the setters. Each one checks its input, changes
' NeoConfig and, on line, hands the change to the unit (a note for its logs + the whole configuration).
' Input out of range gives ERR_NEO240EN_INVALID_OPERANDS; a lost unit on line gives CONN_ERR.
Namespace MELDAREL.Device
    Partial Public Class NEO240EN

        Friend Const GAIN_MIN As Integer = -100, GAIN_MAX As Integer = 12

#Region "Helpers"
        ''' <summary>Applies a change (Nothing: a command only) and hands it to the unit when on line.</summary>
        Private _changes As Integer     ' setters run, so that a read from the unit does not undo one

        Private Function fcSet(change As Action, item As String) As Collection
            If _online AndAlso Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
            _changes += 1
            If change IsNot Nothing Then change()
            ' A zone's size is the number of outputs in it, as the unit counts them.
            For k As Integer = 0 To NeoConfig.zm.zones.Length - 1
                Dim id As UShort = NeoConfig.zm.zones(k).id
                NeoConfig.zm.zones(k).size = CUShort(NeoConfig.zm.outputs.Count(Function(o) o.zone = id))
            Next
            ' An output's level (gain) is its own (localGain) plus its zone's (zoneGain), as the unit keeps them.
            For k As Integer = 0 To NeoConfig.zm.outputs.Length - 1
                Dim z As Integer = fiZone(NeoConfig.zm.outputs(k).zone)
                NeoConfig.zm.outputs(k).zoneGain = If(z < 0, CSByte(0), NeoConfig.zm.zones(z).gain)
                NeoConfig.zm.outputs(k).gain = CSByte(Math.Max(-128, Math.Min(127, CInt(NeoConfig.zm.outputs(k).localGain) + NeoConfig.zm.outputs(k).zoneGain)))
            Next
            If Not _online Then Return Result(NEO_RESULT.OK)
            Dim ok As Boolean = fbNote(item) AndAlso pWriteRemote(CONFIG_FILE, fbSerialize(NeoConfig), Nothing) = ST_OK
            _onDate = False       ' the unit's data changed: read back from it (then data_On_Date), as the program expects
            Return Result(If(ok, NEO_RESULT.OK, NEO_RESULT.CONN_ERR))
        End Function

        Private Shared Function fcBad() As Collection
            Return Result(NEO_RESULT.ERR_NEO240EN_INVALID_OPERANDS)
        End Function

        Private Shared Function fiFind(Of T)(arr As T(), match As Predicate(Of T)) As Integer
            Return If(arr Is Nothing, -1, Array.FindIndex(arr, match))
        End Function

        Private Function fiZone(id As Integer) As Integer
            Return fiFind(NeoConfig.zm.zones, Function(z) z.id = id)
        End Function
        Private Function fiOut(id As Integer) As Integer
            Return fiFind(NeoConfig.zm.outputs, Function(o) o.id = id)
        End Function
        Private Function fiSrc(id As Integer) As Integer
            Return fiFind(NeoConfig.zm.sources, Function(s) s.id = id)
        End Function
        Private Function fiSrcCn(id As Integer) As Integer
            Return fiFind(NeoConfig.zm.sources_cn, Function(s) s.id = id)
        End Function
        Private Shared Function fbGain(v As Integer) As Boolean
            Return v >= GAIN_MIN AndAlso v <= GAIN_MAX
        End Function
        Private Function fbLine(line As Integer) As Boolean
            Return line >= 1 AndAlso line <= NeoConfig.deviceInfo.outputsCount
        End Function

        ''' <summary>A source setter: local sources first, then CobraNet/AES67 ones.</summary>
        Private Function fcSource(id As Integer, local As Action(Of Integer), cn As Action(Of Integer), item As String) As Collection
            Dim i As Integer = fiSrc(id)
            If i >= 0 Then Return fcSet(Sub() local(i), item)
            i = fiSrcCn(id)
            If i >= 0 Then Return fcSet(Sub() cn(i), item)
            Return fcBad()
        End Function
#End Region

#Region "Zones, outputs, sources"
        Public Function foSetZoneMute(id As UShort, mute As Boolean, save As Boolean) As Collection
            Dim i As Integer = fiZone(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.zones(i).mute = mute, "zone_mute " & id)
        End Function

        Public Function foSetZoneVolume(id As UShort, gain As SByte, save As Boolean) As Collection
            Dim i As Integer = fiZone(id)
            If i < 0 OrElse Not fbGain(gain) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.zones(i).gain = gain, "zone_volume " & id)
        End Function

        Public Function foSetZoneVolumeVA(id As UShort, enable As Boolean, gain As SByte, save As Boolean) As Collection
            Dim i As Integer = fiZone(id)
            If i < 0 OrElse Not fbGain(gain) Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.zm.zones(i).gainVAenabled = enable
                             NeoConfig.zm.zones(i).gainVA = gain
                         End Sub, "zone_volume_va " & id)
        End Function

        Public Function foSetZoneDisarm(id As UShort, disarm As Boolean, save As Boolean) As Collection
            Dim i As Integer = fiZone(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.zm.zones(i).disarmed = disarm
                             NeoConfig.systemStatus.DIS_Active = NeoConfig.zm.zones.Any(Function(z) z.disarmed)
                         End Sub, "zone_disarm " & id & If(disarm, " on", " off"))
        End Function

        Public Function foSetZoneExtraInfo(id As UShort, name As String, desc As String) As Collection
            Dim i As Integer = fiZone(id)
            If i < 0 Then Return fcBad()
            If name Is Nothing OrElse name.Length > 31 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG)
            Return fcSet(Sub()
                             NeoConfig.zm.zones(i).name = name
                             NeoConfig.zm.zones(i).desc = desc
                         End Sub, "zone_name_and_description " & id)
        End Function

        Public Function foSetZoneRoute(id As UShort, source As Byte, save As Boolean) As Collection
            Dim i As Integer = fiZone(id)
            If i < 0 OrElse (source <> 0 AndAlso fiSrc(source) < 0 AndAlso fiSrcCn(source) < 0) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.zones(i).source = source, "zone_routing " & id)
        End Function

        Public Function foSetZoneMultiRoute(zones As UShort(), sources As Byte(), save As Boolean) As Collection
            If zones Is Nothing OrElse sources Is Nothing OrElse zones.Length <> sources.Length Then Return fcBad()
            If zones.Any(Function(z) fiZone(z) < 0) Then Return fcBad()
            Return fcSet(Sub()
                             For k As Integer = 0 To zones.Length - 1
                                 NeoConfig.zm.zones(fiZone(zones(k))).source = sources(k)
                             Next
                         End Sub, "zone_routing " & String.Join(",", zones))
        End Function

        Public Function foSetAddZones(count As UShort) As Collection
            If count < 1 Then Return fcBad()
            Return fcSet(Sub()
                             Dim z As List(Of sT_ZONE_STATUS) = NeoConfig.zm.zones.ToList()
                             Dim nextId As Integer = If(z.Count = 0, 1, z.Max(Function(x) x.id) + 1)
                             For k As Integer = 0 To count - 1
                                 z.Add(New sT_ZONE_STATUS With {.id = CUShort(nextId + k), .name = "Z" & (nextId + k).ToString("00"), .desc = String.Empty})
                             Next
                             NeoConfig.zm.zones = z.ToArray()
                         End Sub, "zones_config add " & count)
        End Function

        Public Function foSetDeleteZone(id As UShort) As Collection
            Return foSetDeleteZone(New UShort() {id})
        End Function

        Public Function foSetDeleteZone(ids As UShort()) As Collection
            If ids Is Nothing OrElse ids.Any(Function(z) fiZone(z) < 0) Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.zm.zones = NeoConfig.zm.zones.Where(Function(z) Not ids.Contains(z.id)).ToArray()
                             For k As Integer = 0 To NeoConfig.zm.outputs.Length - 1
                                 If ids.Contains(NeoConfig.zm.outputs(k).zone) Then NeoConfig.zm.outputs(k).zone = 0
                             Next
                         End Sub, "zone_unlink " & String.Join(",", ids))
        End Function

        Public Function foSetAddChToZone(zoneId As UShort, outputs As UShort()) As Collection
            If fiZone(zoneId) < 0 OrElse outputs Is Nothing OrElse outputs.Any(Function(o) fiOut(o) < 0) Then Return fcBad()
            Return fcSet(Sub()
                             For Each o As UShort In outputs
                                 NeoConfig.zm.outputs(fiOut(o)).zone = zoneId
                             Next
                         End Sub, "zones_link " & zoneId)
        End Function

        Public Function foSetClearZoneChannels(zoneId As UShort) As Collection
            If fiZone(zoneId) < 0 Then Return fcBad()
            Return fcSet(Sub()
                             For k As Integer = 0 To NeoConfig.zm.outputs.Length - 1
                                 If NeoConfig.zm.outputs(k).zone = zoneId Then NeoConfig.zm.outputs(k).zone = 0
                             Next
                         End Sub, "zone_unlink " & zoneId)
        End Function

        Public Function foSetZoneManagerFactoryReset() As Collection
            Return fcSet(Sub()
                             Dim d As sNEO240EN_NEO_CONFIG = fDefaultConfig(NeoConfig.deviceInfo.modelCode)
                             NeoConfig.zm = d.zm
                             NeoConfig.zm_ex = d.zm_ex
                         End Sub, "zones_all_unlink")
        End Function

        Public Function foSetAllVaVolumesEnable(enable As Boolean) As Collection
            Return fcSet(Sub()
                             For k As Integer = 0 To NeoConfig.zm.zones.Length - 1
                                 NeoConfig.zm.zones(k).gainVAenabled = enable
                             Next
                             For k As Integer = 0 To NeoConfig.zm.sources.Length - 1
                                 NeoConfig.zm.sources(k).gainVAenabled = enable
                             Next
                         End Sub, "zone_volume_va all " & enable)
        End Function

        Public Function foSetClonePAVolumesToVA() As Collection
            Return fcSet(Sub()
                             For k As Integer = 0 To NeoConfig.zm.zones.Length - 1
                                 NeoConfig.zm.zones(k).gainVA = NeoConfig.zm.zones(k).gain
                             Next
                             For k As Integer = 0 To NeoConfig.zm.sources.Length - 1
                                 NeoConfig.zm.sources(k).gainVA = NeoConfig.zm.sources(k).gain
                             Next
                         End Sub, "zone_volume_va clone")
        End Function

        Public Function foSetOutputMute(id As UShort, mute As Boolean, save As Boolean) As Collection
            Dim i As Integer = fiOut(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.outputs(i).mute = mute, "out_amp_mute " & id)
        End Function

        Public Function foSetOutputVolume(id As UShort, gain As SByte, save As Boolean) As Collection
            Dim i As Integer = fiOut(id)
            If i < 0 OrElse Not fbGain(gain) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.outputs(i).localGain = CSByte(gain - NeoConfig.zm.outputs(i).zoneGain), "out_amp_volume " & id)
        End Function

        Public Function foSetOutputLoudness(id As UShort, loudness As Boolean, save As Boolean) As Collection
            Dim i As Integer = fiOut(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.outputs(i).loudness = loudness, "out_amp_loudness " & id)
        End Function

        Public Function foSetOutputEqualizer(id As UShort, eq As Boolean, save As Boolean) As Collection
            Dim i As Integer = fiOut(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.outputs(i).equalizer = eq, "out_amp_xeq_enable " & id)
        End Function

        Public Function foSetOutputExtraInfo(id As UShort, name As String, desc As String) As Collection
            Dim i As Integer = fiOut(id)
            If i < 0 Then Return fcBad()
            If name Is Nothing OrElse name.Length > 31 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG)
            Return fcSet(Sub()
                             NeoConfig.zm.outputs(i).name = name
                             NeoConfig.zm.outputs(i).desc = desc
                         End Sub, "out_amp_name_and_description " & id)
        End Function

        Public Function foSetOutputAsBackup(id As UShort) As Collection
            Dim i As Integer = fiOut(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.zm.outputs(i).isBackupCh = True
                             NeoConfig.zm.outputs(i).zone = 0
                         End Sub, "out_amp_reserve_yes " & id)
        End Function

        Public Function foSetBackupChannel(id As UShort, backup As UShort, save As Boolean) As Collection
            Dim i As Integer = fiOut(id), b As Integer = fiOut(backup)
            If i < 0 OrElse b < 0 OrElse i = b Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.zm.outputs(i).bkpChannel = backup
                             NeoConfig.zm.outputs(b).isBackupCh = True
                         End Sub, "out_amp_reserve_channel " & id)
        End Function

        Public Function foSetClearBackupChannel(id As UShort, save As Boolean) As Collection
            Dim i As Integer = fiOut(id)
            If i < 0 Then Return fcBad()
            Return fcSet(Sub()
                             If NeoConfig.zm.outputs(i).isBackupCh Then
                                 NeoConfig.zm.outputs(i).isBackupCh = False
                                 For k As Integer = 0 To NeoConfig.zm.outputs.Length - 1
                                     If NeoConfig.zm.outputs(k).bkpChannel = id Then NeoConfig.zm.outputs(k).bkpChannel = 0
                                 Next
                             End If
                             NeoConfig.zm.outputs(i).bkpChannel = 0
                         End Sub, "out_amp_reserve_no " & id)
        End Function

        ''' <summary>Assigns override output ov (1-based) to a zone (0: none); an extension's zones are the master's.</summary>
        Public Function foSetOvZoneAssignation(ov As Byte, zoneId As UShort) As Collection
            If ov < 1 OrElse ov > NeoConfig.ioPins.ov.Length Then Return fcBad()
            Return fcSet(Sub() NeoConfig.ioPins.ov(ov - 1).zoneId = zoneId, "override_config " & ov)
        End Function

        Public Function foSetOutputPrioConfig(ch As Byte, app As Boolean, muteOverride As Boolean, volOverride As Boolean, volOffset As Boolean, gain As SByte) As Collection
            If ch < 1 OrElse ch > NeoConfig.zm_ex.outputs.Length OrElse Not fbGain(gain) Then Return fcBad()
            Return fcSet(Sub()
                             With NeoConfig.zm_ex.outputs(ch - 1)
                                 .prio_modeMuteOverride = muteOverride
                                 .prio_modeVolOverride = volOverride
                                 .prio_modeVolOffset = volOffset
                                 .prio_gain = gain
                             End With
                         End Sub, "volume_priorities_amp_output_priorities " & ch)
        End Function

        Public Function foSetPrioInVolume(gain As SByte) As Collection
            If Not fbGain(gain) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm_ex.prioInVol = gain, "volume_priorities_general_inputs_priorities")
        End Function

        Public Function foSetLiveSourceConfiguration(id As String, mode As LIVE_SOURCES_MODE_FLAGS, prio As Byte, volume As String) As Collection
            Dim i As Integer
            If Not Integer.TryParse(id, i) OrElse i < 1 OrElse i > NeoConfig.zm_ex.liveSources.Length Then Return fcBad()
            Dim v As Integer
            If Not Integer.TryParse(volume, v) OrElse Not fbGain(v) Then Return fcBad()
            Return fcSet(Sub()
                             With NeoConfig.zm_ex.liveSources(i - 1)
                                 .overridesSysVol = (mode And LIVE_SOURCES_MODE_FLAGS.MODE_VOL_OVERRIDE) <> 0
                                 .prioLevel = prio
                                 .volume = CSByte(v)
                             End With
                         End Sub, "live_source_name " & i)
        End Function

        Public Function foSetOutputsDelays(values As Byte()) As Collection
            If values Is Nothing OrElse values.Length <> NeoConfig.adau.outputDelay.valueMs.Length Then Return fcBad()
            Return fcSet(Sub() NeoConfig.adau.outputDelay.valueMs = CType(values.Clone(), Byte()), "out_amp_config delays")
        End Function

        Public Function foSetSourceMute(id As UShort, mute As Boolean, save As Boolean) As Collection
            Return fcSource(id, Sub(i) NeoConfig.zm.sources(i).mute = mute, Sub(i) NeoConfig.zm.sources_cn(i).mute = mute, "audio_input_mute " & id)
        End Function

        Public Function foSetSourceVolume(id As UShort, gain As SByte, save As Boolean) As Collection
            If Not fbGain(gain) Then Return fcBad()
            Return fcSource(id, Sub(i) NeoConfig.zm.sources(i).gain = gain, Sub(i) NeoConfig.zm.sources_cn(i).gain = gain, "audio_input_volume " & id)
        End Function

        Public Function foSetSourceVolumeVA(id As UShort, enable As Boolean, gain As SByte, save As Boolean) As Collection
            If Not fbGain(gain) Then Return fcBad()
            Return fcSource(id, Sub(i)
                                    NeoConfig.zm.sources(i).gainVAenabled = enable
                                    NeoConfig.zm.sources(i).gainVA = gain
                                End Sub,
                            Sub(i)
                                NeoConfig.zm.sources_cn(i).gainVAenabled = enable
                                NeoConfig.zm.sources_cn(i).gainVA = gain
                            End Sub, "audio_input_volume_va " & id)
        End Function

        Public Function foSetSourceEnhancer(id As Byte, enable As Boolean, save As Boolean) As Collection
            Return fcSource(id, Sub(i) NeoConfig.zm.sources(i).enhancer = enable, Sub(i) NeoConfig.zm.sources_cn(i).enhancer = enable, "audio_input_lse " & id)
        End Function

        Public Function foSetSourceEqualizer(id As Byte, enable As Boolean, save As Boolean) As Collection
            Return fcSource(id, Sub(i) NeoConfig.zm.sources(i).equalizer = enable, Sub(i) NeoConfig.zm.sources_cn(i).equalizer = enable, "audio_input_xeq_enable " & id)
        End Function

        Public Function foSetSourceExtraInfo(id As Byte, name As String, desc As String) As Collection
            If name Is Nothing OrElse name.Length > 31 Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_NAME_TOO_LONG)
            Return fcSource(id, Sub(i)
                                    NeoConfig.zm.sources(i).name = name
                                    NeoConfig.zm.sources(i).desc = desc
                                End Sub,
                            Sub(i)
                                NeoConfig.zm.sources_cn(i).name = name
                                NeoConfig.zm.sources_cn(i).desc = desc
                            End Sub, "audio_input_name_and_description " & id)
        End Function

        ''' <summary>Band of the equalizer of an input (kind 1) or output (kind 2); bar is 1-based.</summary>
        Public Function foSetEqBar(kind As Byte, chId As UShort, bar As Byte, enable As Boolean, type As Byte, freq As UInteger, gain As Short, boost As Short, q As Single, save As Boolean, coef As Single()) As Collection
            Dim bars As sNEO240EN_EQ_BAR()
            If kind = 1 AndAlso fiSrc(chId) >= 0 Then
                bars = NeoConfig.adau.inProc(fiSrc(chId)).eq_bar
            ElseIf kind = 2 AndAlso fiOut(chId) >= 0 Then
                bars = NeoConfig.adau.outProc(fiOut(chId)).eq_bar
            Else
                Return fcBad()
            End If
            If bar < 1 OrElse bar > bars.Length OrElse freq > 24000 OrElse q < 0 OrElse q > 16 Then Return fcBad()
            Dim c As Single() = If(coef IsNot Nothing, CType(coef.Clone(), Single()), Nothing)
            If c Is Nothing AndAlso enable AndAlso Not foSetCoefEq(type, freq, gain, boost, q, c) Then Return fcBad()
            Return fcSet(Sub()
                             bars(bar - 1) = New sNEO240EN_EQ_BAR With {.enable = enable, .type = type, .freq = freq, .boost = boost, .gain = gain, .Q_Slope = q, .coef = c}
                         End Sub, If(kind = 1, "audio_input_xeq ", "out_amp_xeq ") & chId)
        End Function

        Public Shared ReadOnly Property NEO240EN_EQ_TYPE_GRAPHIC As Byte = 169

        ''' <summary>Biquad coefficients b0 b1 b2 a1 a2 (normalised) of an EQ filter type (160 peak, 161 low
        ''' shelf, 162 high shelf, 163 low pass, 164 high pass, 165 band pass, 166/167 Butterworth LP/HP,
        ''' 169 graphic band) at 48 kHz.</summary>
        Public Shared Function foSetCoefEq(type As Byte, freq As UInteger, gain As Short, boost As Short, q As Single, ByRef coef As Single()) As Boolean
            If freq = 0 OrElse freq >= 24000 Then Return False
            If type = 166 OrElse type = 167 Then q = CSng(1 / Math.Sqrt(2))
            If q <= 0 Then Return False
            Dim a As Double = Math.Pow(10, (CInt(gain) + boost) / 40.0)
            Dim w As Double = 2 * Math.PI * freq / 48000.0, cw As Double = Math.Cos(w), al As Double = Math.Sin(w) / (2 * q)
            Dim b0, b1, b2, a0, a1, a2 As Double
            Select Case type
                Case 160, 169
                    b0 = 1 + al * a : b1 = -2 * cw : b2 = 1 - al * a : a0 = 1 + al / a : a1 = -2 * cw : a2 = 1 - al / a
                Case 161, 162
                    Dim s As Integer = If(type = 161, -1, 1), sq As Double = 2 * Math.Sqrt(a) * al
                    b0 = a * ((a + 1) + s * (a - 1) * cw + sq) : b1 = -2 * s * a * ((a - 1) + s * (a + 1) * cw) : b2 = a * ((a + 1) + s * (a - 1) * cw - sq)
                    a0 = (a + 1) - s * (a - 1) * cw + sq : a1 = 2 * s * ((a - 1) - s * (a + 1) * cw) : a2 = (a + 1) - s * (a - 1) * cw - sq
                Case 163, 166
                    b0 = (1 - cw) / 2 : b1 = 1 - cw : b2 = b0 : a0 = 1 + al : a1 = -2 * cw : a2 = 1 - al
                Case 164, 167
                    b0 = (1 + cw) / 2 : b1 = -(1 + cw) : b2 = b0 : a0 = 1 + al : a1 = -2 * cw : a2 = 1 - al
                Case 165
                    b0 = al : b1 = 0 : b2 = -al : a0 = 1 + al : a1 = -2 * cw : a2 = 1 - al
                Case Else
                    Return False
            End Select
            coef = New Single() {CSng(b0 / a0), CSng(b1 / a0), CSng(b2 / a0), CSng(a1 / a0), CSng(a2 / a0)}
            Return True
        End Function
#End Region

#Region "CobraNet / AES67 sources and broadcast"
        Public Function foAddCobranetSource(bundle As UShort, channel As Byte, name As String, desc As String, save As Boolean) As Collection
            Return foAddAESAudioSource(bundle, channel, False, name, desc, save)
        End Function

        Public Function foAddAESAudioSource(bundle As UShort, channel As Byte, fastLink As Boolean, name As String, desc As String, save As Boolean) As Collection
            If bundle = 0 OrElse name Is Nothing OrElse name.Length > 31 Then Return fcBad()
            Return fcSet(Sub()
                             Dim l As List(Of sT_SOURCE_CN_STATUS) = NeoConfig.zm.sources_cn.ToList()
                             Dim id As Integer = SOURCES_COUNT + 1
                             Do While l.Any(Function(s) s.id = id) : id += 1 : Loop
                             l.Add(New sT_SOURCE_CN_STATUS With {.id = CByte(id), .cn_bundle = bundle, .cn_channel = channel, .fastLink = fastLink, .name = name, .desc = desc})
                             NeoConfig.zm.sources_cn = l.ToArray()
                         End Sub, "in_audio_cobranet_add " & bundle)
        End Function

        Public Function foEditCobranetSource(id As Byte, bundle As UShort, channel As Byte, save As Boolean) As Collection
            Return foEditAESAudioSource(id, bundle, channel, False, save)
        End Function

        Public Function foEditAESAudioSource(id As Byte, bundle As UShort, channel As Byte, fastLink As Boolean, save As Boolean) As Collection
            Dim i As Integer = fiSrcCn(id)
            If i < 0 OrElse bundle = 0 Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.zm.sources_cn(i).cn_bundle = bundle
                             NeoConfig.zm.sources_cn(i).cn_channel = channel
                             NeoConfig.zm.sources_cn(i).fastLink = fastLink
                         End Sub, "in_audio_cobranet " & id)
        End Function

        Public Function foRemoveCobranetSource(id As Byte, save As Boolean) As Collection
            If fiSrcCn(id) < 0 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zm.sources_cn = NeoConfig.zm.sources_cn.Where(Function(s) s.id <> id).ToArray(), "in_audio_cobranet_delete " & id)
        End Function

        ''' <summary>Takes a stream by its multicast address: gives the bundle of the unit's streams at that address
        ''' (239.69.x.y, as fbGetAesStreamInfo) and its port; another address gets no bundle (0) but its port.</summary>
        Public Function foAddAESCustomStream(ip As String, port As UShort, ByRef bundle As UShort, ByRef port2 As UShort) As Collection
            Dim a As Byte() = fbIp(ip)
            If a Is Nothing OrElse a(0) < 224 OrElse a(0) > 239 OrElse port = 0 Then Return fcBad()
            bundle = If(a(0) = 239 AndAlso a(1) = 69, CUShort(a(2) * 256 + a(3)), 0US)
            port2 = port
            Return fcSet(Nothing, "in_audio_aes67_custom_streams " & bundle & " " & ip & ":" & port)
        End Function

        Private Function fcBroadcast(enable As Boolean, dinamic As Boolean, privateMode As Boolean, encrypt As Boolean, sap As Boolean, bundle As UShort, disabled As Byte()) As Collection
            If enable AndAlso bundle = 0 Then Return fcBad()
            Return fcSet(Sub()
                             With NeoConfig.zm.cnBroadcast
                                 .enable = enable
                                 .dinamic = dinamic
                                 .privateMode = privateMode
                                 .encryptAudio = encrypt
                                 .sapAnnouncement = sap
                                 .bundle = bundle
                                 .disabledSources = If(disabled, New Byte() {})
                             End With
                         End Sub, "in_audio_cobranet_bundle_number " & bundle)
        End Function

        Public Function foSetSourcesBroacast(enable As Boolean, dinamic As Boolean, privateMode As Boolean, bundle As UShort, disabled As Byte()) As Collection
            Return fcBroadcast(enable, dinamic, privateMode, False, False, bundle, disabled)
        End Function

        Public Function foSetSourcesBroacastAdv(enable As Boolean, dinamic As Boolean, privateMode As Boolean, encrypt As Boolean, sap As Boolean, bundle As UShort, disabled As Byte()) As Collection
            Return fcBroadcast(enable, dinamic, privateMode, encrypt, sap, bundle, disabled)
        End Function

        Public Function foSetLiveSourcesTxConfiguration(bundle As UShort, privateMode As Boolean, disabled As Byte()) As Collection
            Return foSetLiveSourcesTxConfigurationAdv(bundle, privateMode, disabled, False, False)
        End Function

        Public Function foSetLiveSourcesTxConfigurationAdv(bundle As UShort, privateMode As Boolean, disabled As Byte(), encrypt As Boolean, sap As Boolean) As Collection
            Return fcSet(Sub()
                             With NeoConfig.zm_ex
                                 .liveSourceTxBundle = bundle
                                 .liveSourceTxPrivateMode = privateMode
                                 .liveSourceTxAudioEncrypt = encrypt
                                 .liveSourceTxSapAnnouncement = sap
                                 For k As Integer = 0 To .liveSources.Length - 1
                                     .liveSources(k).txDisabled = disabled IsNot Nothing AndAlso disabled.Contains(CByte(k + 1))
                                 Next
                             End With
                         End Sub, "in_audio_aes67_txstream " & bundle)
        End Function

        ''' <summary>Multicast address of the stream of a bundle (239.69.x.y).</summary>
        Public Function fbGetAesStreamInfo(bundle As UShort, ByRef ip As String) As Boolean
            If bundle = 0 Then Return False
            ip = String.Format("239.69.{0}.{1}", bundle >> 8, bundle And &HFF)
            Return True
        End Function

        Public Function fbGetAesStreamInfoAdv(bundle As UShort, ByRef id As String, ByRef ip As String, ByRef port As UShort) As Boolean
            If Not fbGetAesStreamInfo(bundle, ip) Then Return False
            id = "NEO_" & bundle.ToString
            port = 5004
            Return True
        End Function
#End Region

#Region "Status inputs (ECI), power"
        Public Function foSetEciGeneralEnable(enable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.eci.generalEnable = enable, "in_eci general " & enable)
        End Function
        Public Function foSetEciGeneralFltDetect(enable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.eci.generalFltEnable = enable, "in_eci fault " & enable)
        End Function
        Public Function foSetEciGeneralNCMode(nc As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.eci.generalNCMode = nc, "in_eci nc " & nc)
        End Function
        Public Function foSetGeneralECIEntryPoint(entry As UShort, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.eci.generalEciEntryPoint = entry, "in_eci entry " & entry)
        End Function
        Public Function foSetECIAutoResetEnable(enable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.eci.enableAutoReset = enable, "in_eci autoreset " & enable)
        End Function
        Public Function foSetECIAvoidVaMessagesCut(enable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.eci.avoidVaMsgCutMode = enable, "in_eci avoidcut " & enable)
        End Function

        ''' <summary>x: the zone's input, 1 to the number of outputs.</summary>
        Private Function fcZonalEci(arr As Boolean(), value As Boolean, x As Integer, what As String) As Collection
            If x < 1 OrElse x > arr.Length Then Return fcBad()
            Return fcSet(Sub() arr(x - 1) = value, "in_eci_zonal " & what & " " & x & " " & value)
        End Function
        Public Function foSetEciZonalEnable(enable As Boolean, x As Integer) As Collection
            Return fcZonalEci(NeoConfig.eci.zonalEnable, enable, x, "enable")
        End Function
        Public Function foSetEciZonalFltDetect(enable As Boolean, x As Integer) As Collection
            Return fcZonalEci(NeoConfig.eci.zonalFltEnable, enable, x, "fault")
        End Function
        Public Function foSetEciZonalNCMode(nc As Boolean, x As Integer) As Collection
            Return fcZonalEci(NeoConfig.eci.zonalNCMode, nc, x, "nc")
        End Function

        Public Function foSetRecOutActiveHigh(high As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.recOutActiveHigh = high, "in_status recout " & high)
        End Function
        Public Function foSetStatusOutMode(nc As Boolean, mode As ECI_STATUS_OUT_FLTDIS_MODES) As Collection
            If Not [Enum].IsDefined(GetType(ECI_STATUS_OUT_FLTDIS_MODES), mode) Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.eci.statusOutNormallyClosed = nc
                             NeoConfig.eci.statusOutFLTDISMode = mode
                         End Sub, "in_status mode " & mode.ToString)
        End Function
        Public Function foSetPowerSupervisionEnable(ac As Boolean, batt As Boolean, dc As Boolean, acDcMonitor As Boolean) As Collection
            Return fcSet(Sub()
                             With NeoConfig.powerConfig
                                 .main_supervision = ac
                                 .batt_supervision = batt
                                 .chg_supervision = dc
                                 .internalAcDcIMonitor = acDcMonitor
                             End With
                         End Sub, "in_status power supervision " & ac & " " & batt & " " & dc)
        End Function
#End Region

#Region "Speaker lines, amplifier supervision"
        Public ampSupervisionData As New sAMP_SUPERVISION_DATA With {.ch = New sAMP_SUPERVISION_CH() {}}

        ''' <summary>Measures of the lines as the unit reports them: the loads on its lines (ohms; the unit's file
        ''' lines.txt, one speaker line per text line; a line without a load is not measured). Flags: 0x80 within the
        ''' tolerances of the nominal impedance, 0x20 above (open), 0x40 below (short). The data holds one entry per
        ''' output line, also when the unit can't be reached (the last measures, or none).</summary>
        Public Function foGetAmpSupervisionData(what As Integer) As Collection
            If ampSupervisionData.ch.Length <> NeoConfig.deviceInfo.outputsCount Then ampSupervisionData.ch = New sAMP_SUPERVISION_CH(NeoConfig.deviceInfo.outputsCount - 1) {}
            If Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
            Dim z As Integer() = fiLineLoads()
            ampSupervisionData.ch = New sAMP_SUPERVISION_CH(z.Length - 1) {}
            With NeoConfig.ampSupervisionConfig
                For i As Integer = 0 To z.Length - 1
                    If z(i) <= 0 Then Continue For
                    Dim flags As UShort = &H80
                    If .zNominal(i) > 0 AndAlso z(i) * 100 > CInt(.zNominal(i)) * (100 + .zUpperTolerance) Then flags = &H20
                    If .zNominal(i) > 0 AndAlso z(i) * 100 < CInt(.zNominal(i)) * (100 - .zLowerTolerance) Then flags = &H40
                    ampSupervisionData.ch(i) = New sAMP_SUPERVISION_CH With {.accuracy = 100, .statusFlags = flags, .zSense_mean = CUShort(Math.Min(z(i), UShort.MaxValue))}
                Next
            End With
            Return Result(NEO_RESULT.OK)
        End Function

        Friend Const LINES_FILE As String = "lines.txt"

        Private Function fiLineLoads() As Integer()
            Dim z(NeoConfig.deviceInfo.outputsCount - 1) As Integer
            Dim data As Byte() = pReadRemote(LINES_FILE, Nothing)
            If data IsNot Nothing Then
                Dim l As String() = Text.Encoding.ASCII.GetString(data).Split(ControlChars.Lf)
                For i As Integer = 0 To Math.Min(l.Length, z.Length) - 1
                    Integer.TryParse(l(i).Trim(), z(i))
                Next
            End If
            Return z
        End Function

        Public Function foSetAmpChSupervisionEnable(enable As Boolean, ch As Byte, save As Boolean) As Collection
            If Not fbLine(ch) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.ampSupervisionConfig.chEnable(ch - 1) = enable, "out_amp_supervision_en " & ch & " " & enable)
        End Function
        Public Function foSetLineProtectEnable(enable As Boolean, line As Byte) As Collection
            If Not fbLine(line) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.ampSupervisionConfig.lineProtectEnable(line - 1) = enable, "impedance_protection " & line & " " & enable)
        End Function
        Public Function foSetLineSupEOLEnable(line As UShort, enableA As Boolean, enableB As Boolean) As Collection
            If Not fbLine(line) Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.lineSupervisor.eol(line - 1).enableA = enableA
                             NeoConfig.lineSupervisor.eol(line - 1).enableB = enableB
                         End Sub, "in_eol supervision " & line & " " & enableA & " " & enableB)
        End Function
        ''' <summary>Mode 0 none, 1 impedance measure, 2 A/B lines, 3 class A.</summary>
        Public Function foSetLineSupervisionMode(mode As Byte, line As Byte) As Collection
            If Not fbLine(line) OrElse mode > 3 Then Return fcBad()
            Return fcSet(Sub()
                             With NeoConfig.ampSupervisionConfig
                                 .lineZmeasEnable(line - 1) = mode > 0     ' the A/B and class A modes measure the impedance too
                                 .lineAbModeEnable(line - 1) = mode = 2
                                 .lineClassAModeEnable(line - 1) = mode = 3
                             End With
                         End Sub, "impedance_main supervision " & line & " mode " & mode)
        End Function
        Public Function foSetLineZMeasConfig(hwMin As UShort, hwMax As UShort, lower As UShort, upper As UShort) As Collection
            If hwMin >= hwMax OrElse lower > 100 OrElse upper > 100 Then Return fcBad()
            Return fcSet(Sub()
                             With NeoConfig.ampSupervisionConfig
                                 .zHWMin = hwMin
                                 .zHWMax = hwMax
                                 .zLowerTolerance = lower
                                 .zUpperTolerance = upper
                             End With
                         End Sub, "impedance_total supervision tolerance " & lower & " " & upper)
        End Function
        Private Function fcNominal(arr As UShort(), line As Byte, imp As String, item As String) As Collection
            Dim v As UShort
            If Not fbLine(line) OrElse Not UShort.TryParse(imp, v) OrElse v < NeoConfig.ampSupervisionConfig.zHWMin OrElse v > NeoConfig.ampSupervisionConfig.zHWMax Then Return fcBad()
            Return fcSet(Sub() arr(line - 1) = v, item & " " & line & " " & v)
        End Function
        Public Function foSetNominalImpedance(line As Byte, imp As String) As Collection
            Return fcNominal(NeoConfig.ampSupervisionConfig.zNominal, line, imp, "impedance_nominal")
        End Function
        Public Function foSetNominalImpedanceA(line As Byte, imp As String) As Collection
            Return fcNominal(NeoConfig.ampSupervisionConfig.zNominalA, line, imp, "impedance_nominal_A")
        End Function
        Public Function foSetNominalImpedanceB(line As Byte, imp As String) As Collection
            Return fcNominal(NeoConfig.ampSupervisionConfig.zNominalB, line, imp, "impedance_nominal_B")
        End Function
        ''' <summary>Calibrates the given lines (1-based numbers): on line each takes its measure as nominal
        ''' (state 8 done, 7 measure out of the hardware range); off line they wait (state 1).</summary>
        Public Function foSetCalibrateLines(lines As Byte()) As Collection
            If lines Is Nothing OrElse lines.Any(Function(l) Not fbLine(l)) Then Return fcBad()
            Dim z As Integer() = If(_online AndAlso Connected, fiLineLoads(), Nothing)
            Return fcSet(Sub()
                             With NeoConfig.ampSupervisionConfig
                                 For Each l As Byte In lines
                                     If z Is Nothing Then
                                         .zCalibrationState(l - 1) = 1
                                     ElseIf z(l - 1) >= .zHWMin AndAlso z(l - 1) <= .zHWMax Then
                                         .zNominal(l - 1) = CUShort(z(l - 1))
                                         .zCalibrationState(l - 1) = 8
                                     Else
                                         .zCalibrationState(l - 1) = 7
                                     End If
                                 Next
                             End With
                         End Sub, "impedance_main calibration " & String.Join(",", lines))
        End Function
        Public Function foSetOrderCalibration() As Collection
            Return fcSet(Nothing, "impedance_main calibration all")
        End Function

        ' Factory and maintenance commands: no configuration value, the unit only takes note.
        Public Function foSetAmpSupervisionParameters(a As Integer, b As Integer, c As Integer) As Collection
            Return fcSet(Nothing, "amp supervision parameters " & a & " " & b & " " & c)
        End Function
        Public Function foSetAmpTemperatureThresholds(a As Integer, b As Integer, c As Integer) As Collection
            Return fcSet(Nothing, "amp temperature thresholds " & a & " " & b & " " & c)
        End Function
        Public Function foSetAmpVIMeasureThresholds(a As Integer, b As Integer, c As Integer, d As Integer) As Collection
            Return fcSet(Nothing, "amp VI thresholds " & a & " " & b & " " & c & " " & d)
        End Function
        Public Function foSetCM2SupervisionDisable(a As Boolean, b As Boolean) As Collection
            Return fcSet(Nothing, "CM2 supervision disable " & a)
        End Function
        Public Function foSetConductorPriority(p As Integer) As Collection
            Return fcSet(Nothing, "conductor priority " & p)
        End Function
        Public Function foSetDinamicLimitersDisable(a As Boolean, b As Boolean) As Collection
            Return fcSet(Nothing, "dynamic limiters disable " & a)
        End Function
        Public Function foSetFilter(a As Integer, ch As Integer, enable As Boolean, type As Integer, freq As Integer, g As Integer, b As Integer, q As Single, save As Boolean) As Collection
            Return fcSet(Nothing, "filter " & ch & " " & type & " " & freq)
        End Function
        Public Function foSetNoiseChMute(ch As Integer, mute As Boolean) As Collection
            Return fcSet(Nothing, "noise mute " & ch & " " & mute)
        End Function
        Public Function foSetNoiseTypePink() As Collection
            Return fcSet(Nothing, "noise pink")
        End Function
        Public Function foSetToneMixer(a As Integer, ch As Integer, b As Integer, c As Integer, d As Integer, save As Boolean) As Collection
            Return fcSet(Nothing, "tone mixer " & ch)
        End Function
#End Region

#Region "PTT, VA general"
        Public Function foSetAllCallPtt(enable As Boolean, va As Boolean, save As Boolean) As Collection
            Return fcSet(Sub()
                             If va Then NeoConfig.deviceInfo.enableAllCallPttVa = enable Else NeoConfig.deviceInfo.enableAllCallPttPa = enable
                         End Sub, If(va, "ptt_priorities_general_all_call_va_enable ", "ptt_priorities_general_all_call_pa_enable ") & enable)
        End Function
        Public Function foSetDingDongInPAEnable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.Ptt_ding_dong_in_PA = enable, "ptt_priorities_general_pa_dingdong " & enable)
        End Function
        Public Function foSetDingDongInVAEnable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.Ptt_ding_dong_in_VA = enable, "ptt_priorities_general_va_dingdong " & enable)
        End Function
        Public Function foSetPttMicSupervisionDisable(disable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.Ptt_supervision_disabled = disable, "ptt_priorities_general_ptt_va_disable_supervision " & disable)
        End Function
        Public Function foSetEnablePortXAudioOnEMG(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.enablePortXAudioOnEMG = enable, "flexnet_xemg_audio_port " & enable)
        End Function
        Public Function foSetEnablePortXDataOnEMG(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.enablePortXDataOnEMG = enable, "flexnet_xemg_data_port " & enable)
        End Function
        Public Function foSetPAMicInVAEnable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.PA_MIC_in_VA_Enable = enable, "va_config_general_mics_va_expansion_card_secondary_pa " & enable)
        End Function
        Public Function foSetPASrcInVAEnable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.PA_SRC_in_VA_Enable = enable, "va_config_general_acs_pa_supply " & enable)
        End Function
        Public Function foSetPASrcInBattEnable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.PA_SRC_in_Batt_Enable = enable, "va_config_general_acs_pa_batt_supply " & enable)
        End Function
        Public Function foSetPAMicsOverrideActivation(enable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.enableOverrideWithPAMics = enable, "va_config_general_enable_overrides_with_pa_mics " & enable)
        End Function
        Public Function foSetEventUDPTriggerEcho(enable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.enableUDPTriggerEcho = enable, "va_config_general_enable_eco_triggers_with_udp " & enable)
        End Function
#End Region

#Region "Device: identity, network, access, misc"
        Public Function foSetPlace(place As String, save As Boolean) As Collection
            If place Is Nothing OrElse place.Length > 31 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.deviceInfo.place = place, "location " & place)
        End Function
        Public Function foSetSerialNumber(serial As String, Optional save As Boolean = True) As Collection
            If serial Is Nothing OrElse serial.Length > 16 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.deviceInfo.serial = serial, "serial " & serial)
        End Function
        Public Function foSetMac(mac As Byte()) As Collection
            If mac Is Nothing OrElse mac.Length <> 6 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.deviceInfo.mac = CType(mac.Clone(), Byte()), "mac " & BitConverter.ToString(mac))
        End Function
        Public Function foSetEthernetConfig(ip As Byte(), mask As Byte(), gateway As Byte(), dns As Byte(), Optional save As Boolean = False) As Collection
            For Each b As Byte() In {ip, mask, gateway, dns}
                If b Is Nothing OrElse b.Length <> 4 Then Return fcBad()
            Next
            Return fcSet(Sub()
                             NeoConfig.ethConfig.ip = CType(ip.Clone(), Byte())
                             NeoConfig.ethConfig.mask = CType(mask.Clone(), Byte())
                             NeoConfig.ethConfig.gateway = CType(gateway.Clone(), Byte())
                             NeoConfig.ethConfig.dns = CType(dns.Clone(), Byte())
                         End Sub, "config ethernet " & String.Join(".", ip))
        End Function
        Public Function foSetVLAN(vlanData As UShort, vlanAudio As UShort, save As Boolean) As Collection
            If vlanData > 4094 OrElse vlanAudio > 4094 Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.ethConfig.vlan_datos = vlanData
                             NeoConfig.ethConfig.vlan_audio = vlanAudio
                         End Sub, "flexnet_vlan " & vlanData & " " & vlanAudio)
        End Function
        Public Function foSetVLANOnDevice(vlanData As UShort, vlanAudio As UShort, save As Boolean) As Collection
            Return foSetVLAN(vlanData, vlanAudio, save)
        End Function
        Public Function foSetPassL2(pin As String, save As Boolean) As Collection
            If pin Is Nothing OrElse Not pin.All(AddressOf Char.IsDigit) OrElse pin.Length < 4 OrElse pin.Length > 8 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.deviceInfo.passL2 = pin, "admin_ch2_pwd")
        End Function
        Public Function foSetPassL3(pin As String, save As Boolean) As Collection
            If pin Is Nothing OrElse Not pin.All(AddressOf Char.IsDigit) OrElse pin.Length < 4 OrElse pin.Length > 8 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.deviceInfo.passL3 = pin, "admin_ch3_pwd")
        End Function
        Public Function foSetPassL2Enable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.passL2Enable = enable, "admin_ch2_conf " & enable)
        End Function
        Public Function foSetPassL3Enable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.passL3Enable = enable, "admin_ch3_conf " & enable)
        End Function
        Public Function foSetScreenSaverConfig(enable As Boolean, hiLevel As Byte, loLevel As Byte) As Collection
            If hiLevel > 100 OrElse loLevel > hiLevel Then Return fcBad()
            Return fcSet(Sub() NeoConfig.deviceInfo.ScreenSaver = New sT_SCREEN_SAVER_CONFIG With {.enable = enable, .hiLevel = hiLevel, .loLevel = loLevel}, "screensavers " & enable)
        End Function
        Public Function foSetSystemBeepDisable(disable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.Disable_system_beep = disable, "config beep disable " & disable)
        End Function
        Public Function foSetAudioLinkSupervisionEnable(enable As Boolean, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.enableAudioLinkSupervision = enable, "flexnet audio link supervision " & enable)
        End Function
        Public Function foSetBackupLinkSupervisionDisable(disable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.disableNetworkBackupLinkSupervision = disable, "flexnet backup link supervision disable " & disable)
        End Function
        Public Function foSetFlexnetSubnetBroadcastEnable(enable As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.deviceInfo.enableFlexnetSubnetBroadcast = enable, "flexnet subnet broadcast " & enable)
        End Function
        Public Function foSetSerialPortConfig(va As Boolean, mode As SERIAL_MODES, baud As SERIAL_BAUD_RATES, parity As SERIAL_PARITY, stopBits As SERIAL_STOP_BITS, save As Boolean) As Collection
            If Not [Enum].IsDefined(GetType(SERIAL_BAUD_RATES), baud) OrElse Not [Enum].IsDefined(GetType(SERIAL_PARITY), parity) OrElse Not [Enum].IsDefined(GetType(SERIAL_STOP_BITS), stopBits) Then Return fcBad()
            Dim p As New sNEO240EN_SERIAL_PORT With {.mode = mode, .baud_rate = baud, .parity = parity, .stopBits = stopBits}
            Return fcSet(Sub()
                             If va Then NeoConfig.serialPorts.VA = p Else NeoConfig.serialPorts.PA = p
                         End Sub, "config serial " & If(va, "VA", "PA"))
        End Function
        Public Function foSetGPIOPinConfig(id As Byte, dir As Byte, value As Integer, save As Boolean) As enRESULT_CODES
            If id < 1 OrElse id > NeoConfig.ioPins.gpio.Length OrElse dir > 1 Then Return enRESULT_CODES.ERR_NEO240EN_INVALID_OPERANDS
            Return CType(CInt(fcSet(Sub()
                                        NeoConfig.ioPins.gpio(id - 1).dirOutput = dir = 0
                                        NeoConfig.ioPins.gpio(id - 1).activationValue = value <> 0
                                    End Sub, "gpio " & id)("state")), enRESULT_CODES)
        End Function
        Public Function foSetRemoteMaintenance(enable As Boolean) As Collection
            Return fcSet(Nothing, "remote maintenance " & enable)
        End Function
        Public Function foSetFormatFrontalSDCard() As Collection
            Return fcSet(Nothing, "format frontal SD")
        End Function
        Public Function foSetSoftwareReset() As Collection
            Dim r As Collection = fcSet(Nothing, "software reset")
            If _online Then _onDate = False
            Return r
        End Function
        ''' <summary>Factory values; keepEthernet keeps the network settings.</summary>
        Public Function foSetFactoryReset(keepEthernet As Boolean) As Collection
            Return fcSet(Sub()
                             Dim d As sNEO240EN_NEO_CONFIG = fDefaultConfig(NeoConfig.deviceInfo.modelCode)
                             d.deviceInfo.serial = NeoConfig.deviceInfo.serial
                             d.deviceInfo.mac = NeoConfig.deviceInfo.mac
                             d.deviceInfo.ap_ver = NeoConfig.deviceInfo.ap_ver
                             d.deviceInfo.etxFwVer = NeoConfig.deviceInfo.etxFwVer
                             If keepEthernet Then d.ethConfig = NeoConfig.ethConfig
                             NeoConfig = d
                         End Sub, "config factory reset")
        End Function
#End Region

#Region "Time"
        Private _timeAutoUpdate As Boolean

        Public Function foSetTimeAutoUpdateEnable(enable As Boolean) As Collection
            _timeAutoUpdate = enable
            Return Result(NEO_RESULT.OK)
        End Function

        ''' <summary>Sets the unit's clock (to now by default).</summary>
        Public Function foSetTime(Optional dt As Date = Nothing) As Collection
            If dt = Nothing Then dt = Now
            Dim r As Byte() = fbRequest(OP_TIME, BitConverter.GetBytes(dt.Ticks))
            Return Result(If(r IsNot Nothing AndAlso r(0) = ST_OK, NEO_RESULT.OK, NEO_RESULT.CONN_ERR))
        End Function

        Public Function foGetDeviceTime(ByRef dt As Date, timeoutMs As Integer) As Collection
            Dim r As Byte() = fbRequest(OP_TIME, Nothing)
            If r Is Nothing OrElse r(0) <> ST_OK Then Return Result(NEO_RESULT.CONN_ERR)
            dt = New Date(BitConverter.ToInt64(r, 1))
            Return Result(NEO_RESULT.OK)
        End Function
#End Region

#Region "FlexNet, extensions, master/backup"
        Private Shared Function fbIp(ip As String) As Byte()
            Dim a As Net.IPAddress = Nothing
            If ip Is Nothing OrElse Not Net.IPAddress.TryParse(ip, a) OrElse a.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then Return Nothing
            Return a.GetAddressBytes()
        End Function

        Public Function foSetAddFlexnetDevice(ip As String, model As NEO_DEVICE_MODELS) As Collection
            Dim b As Byte() = fbIp(ip)
            If b Is Nothing OrElse NeoConfig.flexnetSlaves.Any(Function(s) s.IP IsNot Nothing AndAlso s.IP.SequenceEqual(b)) Then Return fcBad()
            Return fcSet(Sub()
                             Dim l As List(Of sNEO240EN_FLEXNET_SLAVE) = NeoConfig.flexnetSlaves.ToList()
                             Dim first As Integer = NeoConfig.deviceInfo.outputsCount + l.Sum(Function(s) CInt(s.outputsCount)) + 1
                             l.Add(New sNEO240EN_FLEXNET_SLAVE With {.IP = b, .modelCode = model, .meldarelDeviceCode = fbFlexnetDeviceCode(ip), .outputsCount = CByte(fiOutputsCount(model)), .firstOutputId = CUShort(first)})
                             NeoConfig.flexnetSlaves = l.ToArray()
                             pUpdateSystemOutputs()
                         End Sub, "flexnet add " & ip)
        End Function

        ''' <summary>The device code of the extension at ip, from what it reports of itself over the link (its model, a plus
        ''' one when its model name ends in "+"); 0 while it does not answer. The codes are invented, like the stand-in's other
        ''' codes: the extension models in the enum's order from 11, the plus ones from 18 (the program takes 11-16 and 18-21).</summary>
        Private Shared Function fbFlexnetDeviceCode(ip As String) As Byte
            Using ext As New NEO240EN
                ext.foConnect(ip, 60000, False, "flexnet")
                Dim t As Date = Now.AddSeconds(1)
                Do Until ext.Connected OrElse Now > t : Threading.Thread.Sleep(20) : Loop
                If Not ext.Connected Then Return 0
                Dim m As NEO_DEVICE_MODELS = CType(ext._unitModel, NEO_DEVICE_MODELS)
                If ext._unitModelName.EndsWith("+") Then Return CByte(18 + Array.IndexOf({NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L}, m))
                Return CByte(11 + Array.IndexOf({NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8250, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_8120, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4500_L, NEO_DEVICE_MODELS.SYSTEM_EXTENDER_4250_L}, m))
            End Using
        End Function
        Public Function foSetUnlinkFlexnetDevice(id As Byte) As Collection
            If Not NeoConfig.flexnetSlaves.Any(Function(s) s.id = id) Then Return fcBad()
            Return foSetUnlinkFlexnetDevice(New Byte() {id})
        End Function
        Public Function foSetUnlinkFlexnetDevice(ids As Byte()) As Collection
            If ids Is Nothing Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.flexnetSlaves = NeoConfig.flexnetSlaves.Where(Function(s) Not ids.Contains(s.id)).ToArray()
                             pUpdateSystemOutputs()
                         End Sub, "flexnet unlink " & String.Join(",", ids))
        End Function
        Public Function foSetUnlinkAllFlexnetDevices() As Collection
            Return foSetUnlinkFlexnetDevice(NeoConfig.flexnetSlaves.Select(Function(s) s.id).ToArray())
        End Function

        ''' <summary>The controller's output table holds the outputs of the system: its own, then each extension's
        ''' numbered on (an extension keeps its outputs' values when the ones before it go). The extensions' FlexNet ids
        ''' run on from 2 in the table's order (1 is the controller's and its backup's), so they shift down when one
        ''' before them goes.</summary>
        Private Sub pUpdateSystemOutputs()
            Dim own As Integer = NeoConfig.deviceInfo.outputsCount
            Dim l As New List(Of sT_OUTPUT_STATUS)(NeoConfig.zm.outputs.Take(own))
            For k As Integer = 0 To NeoConfig.flexnetSlaves.Length - 1
                Dim first As Integer = NeoConfig.flexnetSlaves(k).firstOutputId, nextId As Integer = l.Count + 1
                For j As Integer = 0 To NeoConfig.flexnetSlaves(k).outputsCount - 1
                    Dim i As Integer = fiOut(first + j)
                    Dim o As sT_OUTPUT_STATUS = If(i >= own, NeoConfig.zm.outputs(i), New sT_OUTPUT_STATUS With {.name = "O" & (nextId + j).ToString("00"), .desc = String.Empty})
                    o.id = CUShort(nextId + j)
                    l.Add(o)
                Next
                NeoConfig.flexnetSlaves(k).firstOutputId = CUShort(nextId)
                NeoConfig.flexnetSlaves(k).id = CByte(k + 2)
            Next
            NeoConfig.zm.outputs = l.ToArray()
        End Sub
        Public Function foSetUnlinkNeoExtension() As Collection
            Return fcSet(Sub() NeoConfig.flexnetSlaveConfig = New sNEO240EN_FLEXNET_SLAVE_CONFIG, "flexnet unlink from controller")
        End Function
        Public Function foSetExtensionMasterLink(masterIp As String) As Collection
            If fbIp(masterIp) Is Nothing Then Return fcBad()
            Return fcSet(Sub() NeoConfig.flexnetSlaveConfig = New sNEO240EN_FLEXNET_SLAVE_CONFIG With {.masterIP = fbIp(masterIp), .linkActive = True}, "flexnet link to " & masterIp)
        End Function
        ''' <summary>Asks the unit to look for extensions; they appear in flexnetSlaves when added.</summary>
        Public Function foSetLaunchFlexnetDiscover(Optional startIp As String = Nothing, Optional endIp As String = Nothing) As Collection
            Return fcSet(Nothing, "flexnet discover " & startIp & " " & endIp)
        End Function
        Public Function foSetMasterBackupModeConfig(enable As Boolean, mainIp As String, backupIp As String) As Collection
            Dim m As Byte() = fbIp(mainIp), b As Byte() = fbIp(backupIp)
            If m Is Nothing OrElse b Is Nothing Then Return fcBad()
            Return fcSet(Sub()
                             With NeoConfig.deviceInfo.masterBkpConfig
                                 .enable = enable
                                 .MainMasterIP = m
                                 .BackupMasterIP = b
                                 .iAmBackup = enable AndAlso b.SequenceEqual(NeoConfig.ethConfig.ip)
                             End With
                         End Sub, "config master backup " & enable)
        End Function
#End Region

#Region "ZALROVIO microphones, VCC"
        Public Function foSetZalrovioBusMode(mode As ZALROVIO_BUS_MODES) As Collection
            If Not [Enum].IsDefined(GetType(ZALROVIO_BUS_MODES), mode) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zalrovio.busConfiguredMode = mode, "acsinet bus mode " & mode.ToString)
        End Function
        Public Function foSetZALROVIONetConfig(cfg As stACSINET_CONFIG) As Collection
            If cfg.domainName Is Nothing OrElse cfg.domainName.Length > 31 Then Return fcBad()
            Return fcSet(Sub() NeoConfig.acsinetConfig = cfg.Clone(), "acsinet domain " & cfg.domainName)
        End Function
        Public Function foSetNewZalrovio2Config(mode As ZALROVIO_BUS_MODES, pnp As Boolean, devices As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO()) As Collection
            If devices Is Nothing OrElse devices.GroupBy(Function(d) d.addr).Any(Function(g) g.Count() > 1) Then Return fcBad()
            Return fcSet(Sub()
                             NeoConfig.zalrovio.busConfiguredMode = mode
                             NeoConfig.zalrovio.discoverEnabled = pnp
                             NeoConfig.zalrovio.devicesV2 = CType(devices.Clone(), sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO())
                         End Sub, "acs_gentw_config " & devices.Length)
        End Function
        Public Function foSetAddZalrovioDevice(type As ZALROVIO_DEVICE_TYPES, addr As Byte, word As Byte) As Collection
            If addr < 1 OrElse NeoConfig.zalrovio.devicesV2.Any(Function(d) d.addr = addr) Then Return fcBad()
            Return fcSet(Sub()
                             Dim l As List(Of sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO) = NeoConfig.zalrovio.devicesV2.ToList()
                             l.Add(New sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO With {.addr = addr, .type = type, .installed = True, .supervision = True, .description = String.Empty, .btnAssignation = New Byte() {}, .btnInGroupMode = New Boolean() {}})
                             NeoConfig.zalrovio.devicesV2 = l.ToArray()
                         End Sub, "acsinet add " & addr)
        End Function
        Public Function foSetRemoveZalrovioDevice(addr As Byte) As Collection
            If Not NeoConfig.zalrovio.devicesV2.Any(Function(d) d.addr = addr) Then Return fcBad()
            Return fcSet(Sub() NeoConfig.zalrovio.devicesV2 = NeoConfig.zalrovio.devicesV2.Where(Function(d) d.addr <> addr).ToArray(), "acsinet remove " & addr)
        End Function
        Public Function foSetZalrovioIdentifyDevice(addr As Byte) As Collection
            Return fcSet(Nothing, "acsinet identify " & addr)
        End Function

        ''' <summary>Microphone table file: "ZR2" + pnp + count, then per device addr type flags prio volPA volVA
        ''' and description / buttons as length-prefixed lists.</summary>
        Public Shared Function fbEncodeZALROVIO2DevConfiguration(pnp As Boolean, devices As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO(), ByRef data As Byte()) As Boolean
            If devices Is Nothing Then Return False
            Using ms As New IO.MemoryStream, w As New IO.BinaryWriter(ms)
                w.Write("ZR2".ToCharArray())
                w.Write(pnp)
                w.Write(devices.Length)
                For Each d In devices
                    w.Write(d.addr) : w.Write(CByte(d.type)) : w.Write(d.installed) : w.Write(d.supervision)
                    w.Write(d.customPrio) : w.Write(d.volPA) : w.Write(d.volVA) : w.Write(If(d.description, ""))
                    Dim btn As Byte() = If(d.btnAssignation, New Byte() {})
                    Dim grp As Boolean() = If(d.btnInGroupMode, New Boolean() {})
                    w.Write(btn.Length)
                    For k As Integer = 0 To btn.Length - 1
                        w.Write(btn(k)) : w.Write(k < grp.Length AndAlso grp(k))
                    Next
                Next
                w.Flush()
                data = ms.ToArray()
            End Using
            Return True
        End Function

        Public Shared Function fbDecodeZALROVIO2DevConfiguration(data As Byte(), ByRef pnp As Boolean, ByRef devices As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO()) As Boolean
            Try
                Using r As New IO.BinaryReader(New IO.MemoryStream(data))
                    If New String(r.ReadChars(3)) <> "ZR2" Then Return False
                    pnp = r.ReadBoolean()
                    Dim n As Integer = r.ReadInt32()
                    Dim l(n - 1) As sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO
                    For i As Integer = 0 To n - 1
                        l(i).addr = r.ReadByte() : l(i).type = CType(r.ReadByte(), ZALROVIO_DEVICE_TYPES) : l(i).installed = r.ReadBoolean() : l(i).supervision = r.ReadBoolean()
                        l(i).customPrio = r.ReadByte() : l(i).volPA = r.ReadSByte() : l(i).volVA = r.ReadSByte() : l(i).description = r.ReadString()
                        Dim b As Integer = r.ReadInt32()
                        l(i).btnAssignation = New Byte(b - 1) {}
                        l(i).btnInGroupMode = New Boolean(b - 1) {}
                        For k As Integer = 0 To b - 1
                            l(i).btnAssignation(k) = r.ReadByte() : l(i).btnInGroupMode(k) = r.ReadBoolean()
                        Next
                    Next
                    devices = l
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function foSetConfigVCC(addr As Byte, zone As UShort, info As String, save As Boolean) As Collection
            If addr > 7 OrElse (zone <> 0 AndAlso fiZone(zone) < 0) Then Return fcBad()     ' VCC addresses 0 to 7
            Return fcSet(Sub()
                             Dim l As List(Of sNEO240EN_VCC) = NeoConfig.vcc.Where(Function(v) v.addr <> addr).ToList()
                             l.Add(New sNEO240EN_VCC With {.addr = addr, .zoneId = zone, .info = info})
                             NeoConfig.vcc = l.OrderBy(Function(v) v.addr).ToArray()
                         End Sub, "vcc64_config " & addr)
        End Function
        Public Function foSetRemoveVCC(addr As SByte, save As Boolean) As Collection
            Return fcSet(Sub() NeoConfig.vcc = If(addr < 0, New sNEO240EN_VCC() {}, NeoConfig.vcc.Where(Function(v) v.addr <> addr).ToArray()), If(addr < 0, "vcc64_unlink_all", "vcc64_unlink " & addr))
        End Function
#End Region

#Region "Zone groups"
        ''' <summary>Room for the zone groups: the whole encoding, and its part without the descriptions.</summary>
        Public Const MAX_GROUP_CONFIG_SIZE As Integer = 4000
        Public Shared ReadOnly Property WRITEABLE_CB_CAPACITY As Integer = 1024

        Public Shared Function fsGetDefaultZoneGroupName(id As UShort) As String
            Return "G" & id.ToString("000")
        End Function

        ''' <summary>Groups as bytes: count(2), per group id(2) type(1) n(2) items(2 each) — size is this part —
        ''' then the descriptions (BinaryWriter strings).</summary>
        Public Shared Function fbEncodeGroupsConfiguration(groups As stGROUP_CONFIG(), ByRef data As Byte(), ByRef size As Short) As Boolean
            If groups Is Nothing Then Return False
            Using ms As New IO.MemoryStream, w As New IO.BinaryWriter(ms)
                w.Write(CUShort(groups.Length))
                For Each g In groups
                    Dim items As UShort() = If(g.itemIdList, New UShort() {})
                    w.Write(g.id) : w.Write(CByte(g.type)) : w.Write(CUShort(items.Length))
                    For Each it In items : w.Write(it) : Next
                Next
                If ms.Length > Short.MaxValue Then Return False
                size = CShort(ms.Length)
                For Each g In groups : w.Write(If(g.desc, "")) : Next
                w.Flush()
                data = ms.ToArray()
            End Using
            Return True
        End Function

        Public Shared Function fbDecodeGroupsConfiguration(data As Byte(), ByRef groups As stGROUP_CONFIG()) As Boolean
            Try
                Using r As New IO.BinaryReader(New IO.MemoryStream(data))
                    Dim l(r.ReadUInt16() - 1) As stGROUP_CONFIG
                    For i As Integer = 0 To l.Length - 1
                        l(i).id = r.ReadUInt16()
                        l(i).type = CType(r.ReadByte(), ZM_GROUP_TYPES)
                        l(i).itemIdList = New UShort(r.ReadUInt16() - 1) {}
                        For k As Integer = 0 To l(i).itemIdList.Length - 1 : l(i).itemIdList(k) = r.ReadUInt16() : Next
                    Next
                    For i As Integer = 0 To l.Length - 1 : l(i).desc = r.ReadString() : Next
                    groups = l
                End Using
                fbUpdateGroupsRecursivityLevel(groups, Nothing, Nothing)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Const MAX_GROUP_LEVEL As Integer = 4

        ''' <summary>Level of each group: 1 for a group of zones, 1 + the deepest member for a group of groups
        ''' (a cycle gives a level over MAX_GROUP_LEVEL).</summary>
        Public Shared Function fbUpdateGroupsRecursivityLevel(groups As stGROUP_CONFIG(), cyclic As List(Of UShort), unused As Object) As Boolean
            If groups Is Nothing Then Return False
            Dim ok As Boolean = True
            For i As Integer = 0 To groups.Length - 1
                Dim lvl As Integer = fiGroupLevel(groups, groups(i).id, 0)
                groups(i).recursivityLevel = CByte(Math.Min(lvl, 255))
                If lvl > MAX_GROUP_LEVEL Then
                    ok = False
                    If cyclic IsNot Nothing Then cyclic.Add(groups(i).id)
                End If
            Next
            Return ok
        End Function

        Private Shared Function fiGroupLevel(groups As stGROUP_CONFIG(), id As UShort, depth As Integer) As Integer
            Dim i As Integer = Array.FindIndex(groups, Function(g) g.id = id)
            If i < 0 OrElse depth > MAX_GROUP_LEVEL Then Return depth
            If groups(i).type <> ZM_GROUP_TYPES.ZM_GROUP_TYPE_GROUPS OrElse groups(i).itemIdList Is Nothing OrElse groups(i).itemIdList.Length = 0 Then Return 1
            Return 1 + groups(i).itemIdList.Max(Function(m) fiGroupLevel(groups, m, depth + 1))
        End Function

        Public Shared Function fbValidateGroupsConfig(groups As stGROUP_CONFIG(), ByRef result As GROUP_CONFIG_VALIDATION_RESULTS, ByRef errIds As UShort()) As Boolean
            Dim ids As New List(Of UShort)
            result = fiValidateGroups(groups, ids)
            errIds = ids.Distinct().ToArray()
            Return result = GROUP_CONFIG_VALIDATION_RESULTS.eOk
        End Function

        Private Shared Function fiValidateGroups(groups As stGROUP_CONFIG(), ids As List(Of UShort)) As GROUP_CONFIG_VALIDATION_RESULTS
            If groups Is Nothing Then Return GROUP_CONFIG_VALIDATION_RESULTS.eOk
            If groups.Any(Function(g) g.id = 0) Then ids.Add(0) : Return GROUP_CONFIG_VALIDATION_RESULTS.eIdError
            Dim rep As UShort() = groups.GroupBy(Function(g) g.id).Where(Function(x) x.Count() > 1).Select(Function(x) x.Key).ToArray()
            If rep.Any() Then ids.AddRange(rep) : Return GROUP_CONFIG_VALIDATION_RESULTS.eRepeatedIdError
            For Each g In groups
                ids.Clear()
                ids.Add(g.id)
                Dim items As UShort() = If(g.itemIdList, New UShort() {})
                If items.Distinct().Count() <> items.Length Then Return If(g.type = ZM_GROUP_TYPES.ZM_GROUP_TYPE_GROUPS, GROUP_CONFIG_VALIDATION_RESULTS.eRepeatedIdError, GROUP_CONFIG_VALIDATION_RESULTS.eZoneRepeatedError)
                If g.type = ZM_GROUP_TYPES.ZM_GROUP_TYPE_GROUPS Then
                    If items.Contains(g.id) Then Return GROUP_CONFIG_VALIDATION_RESULTS.eCircularDependYouError
                    If items.Any(Function(m) Not groups.Any(Function(x) x.id = m)) Then Return GROUP_CONFIG_VALIDATION_RESULTS.eItemInvalidError
                    If items.Any(Function(m) groups.First(Function(x) x.id = m).type = ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_GROUPS) Then Return GROUP_CONFIG_VALIDATION_RESULTS.eIncludeAllGroupIdError
                ElseIf g.type = ZM_GROUP_TYPES.ZM_GROUP_TYPE_ZONES Then
                    If items.Any(Function(m) groups.Any(Function(x) x.id = m AndAlso x.type = ZM_GROUP_TYPES.ZM_GROUP_TYPE_ALL_ZONES)) Then Return GROUP_CONFIG_VALIDATION_RESULTS.eIncludeAllZonesIdError
                End If
            Next
            ids.Clear()
            Dim copy As stGROUP_CONFIG() = CType(groups.Clone(), stGROUP_CONFIG())
            If fbUpdateGroupsRecursivityLevel(copy, ids, Nothing) Then Return GROUP_CONFIG_VALIDATION_RESULTS.eOk
            Return If(copy.Any(Function(g) fiGroupLevel(copy, g.id, 0) > 64), GROUP_CONFIG_VALIDATION_RESULTS.eCircularDependError, GROUP_CONFIG_VALIDATION_RESULTS.eRecursivityLevelExceededError)
        End Function

        Public Function foSetGroupsConfig(groups As stGROUP_CONFIG()) As Collection
            Dim res As GROUP_CONFIG_VALIDATION_RESULTS, ids As UShort() = Nothing
            If groups Is Nothing OrElse Not fbValidateGroupsConfig(groups, res, ids) Then Return fcBad()
            Dim data As Byte() = Nothing, size As Short
            If Not fbEncodeGroupsConfiguration(groups, data, size) OrElse data.Length > MAX_GROUP_CONFIG_SIZE OrElse size > WRITEABLE_CB_CAPACITY Then Return Result(NEO_RESULT.WARNING_ERR_INVALID_TOO_LARGE)
            Return fcSet(Sub() NeoConfig.zm.groups = CType(groups.Clone(), stGROUP_CONFIG()), "zones_groups_config " & groups.Length)
        End Function
#End Region

#Region "Vumeters"
        ''' <summary>Audio levels (dB) as the unit measures them; the stand-in has no audio: silence.</summary>
        Private Function fcLevel(found As Boolean, ByRef level As SByte) As Collection
            If Not found Then Return fcBad()
            If Not Connected Then Return Result(NEO_RESULT.CONN_ERR)
            level = SByte.MinValue
            Return Result(NEO_RESULT.OK)
        End Function
        Public Function foGetSourceVumeter(id As Byte, ByRef level As SByte) As Collection
            Return fcLevel(fiSrc(id) >= 0, level)
        End Function
        Public Function foGetOutputVumeter(id As UShort, ByRef level As SByte) As Collection
            Return fcLevel(fiOut(id) >= 0, level)
        End Function
        Public Function foGetCobranetSourceVumeter(id As Byte, ByRef level As SByte) As Boolean
            Return fcLevel(fiSrcCn(id) >= 0, level)("state") = NEO_RESULT.OK
        End Function
        Public Function foGetCobranetVumeters() As Collection
            Return Result(If(Connected, NEO_RESULT.OK, NEO_RESULT.CONN_ERR))
        End Function
        Public Sub startVumetersRead(all As Boolean)
        End Sub
        Public Sub stopVumetersRead()
        End Sub
#End Region

    End Class
End Namespace

Imports NEOc
Imports R = NEOc.My.Resources.StringResources
Imports C = NEOc.clsFormZoneList.COLS
Imports T = NEOc.clsFormZoneList.ItemTypeToShow
Imports TGT = NEOc.Sys.SYSCTRL_TARGET

Public Class MessageTests
    Inherits PageHelp

    ''' <summary>A mono 16-bit WAV at the controller's default message rate (24 kHz).</summary>
    Private Shared Function Wav(dir As String, name As String, seconds As Double) As String
        ' 16-bit mono at 24000 samples a second takes 48000 bytes per second. For example, 2 s
        ' gives 96000 data bytes, about 94 KB in the list.
        Dim path = IO.Path.Combine(dir, name & ".wav"), data = New Byte(CInt(48000 * seconds) - 1) {}
        ' The filler bytes are not constant, so a downloaded copy with a missing or shifted block
        ' fails the byte comparison.
        For i = 0 To data.Length - 1 : data(i) = CByte(i Mod 251) : Next
        Using w As New IO.BinaryWriter(IO.File.Create(path))
            ' BinaryWriter writes Integer as 4 bytes and Short as 2 bytes, little-endian. Here
            ' that is the RIFF size (36 + data length), a 16-byte fmt chunk, format 1 (PCM) and 1
            ' channel.
            w.Write("RIFF".ToCharArray) : w.Write(36 + data.Length) : w.Write("WAVEfmt ".ToCharArray) : w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(1))
            ' Sample rate 24000, byte rate 48000, block align 2 and 16 bits per sample, then the
            ' data chunk with its length and bytes.
            w.Write(24000) : w.Write(48000) : w.Write(CShort(2)) : w.Write(CShort(16)) : w.Write("data".ToCharArray) : w.Write(data.Length) : w.Write(data)
        End Using
        Return path
    End Function

    Private Shared Function TempDir() As String
        ' Each test gets its own folder, which it deletes with everything in it in its Finally
        ' block.
        Return IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "h14-" & Guid.NewGuid.ToString("N"))).FullName
    End Function

    Private Shared Function UploadGrid() As DataGridView
        Dim up = clsNEOcGUI.frmUploadAudioFiles
        ' The list form sits behind a non-public property that is read through reflection. If that
        ' property is renamed, GetProperty returns Nothing and this line throws.
        Return CType(up.GetType.GetProperty("_frmUploadFileList", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(up), clsFrmDatagridTemplate).dgvShowInfo
    End Function

    ''' <summary>Rows of the upload window: file name and status.</summary>
    Private Shared Function Uploads() As String()
        ' The status is refreshed before the rows are read. Each row becomes "<column 2>: <column
        ' 6>", that is, the file name and its status.
        pUpdateUploadingFilesStatus()
        Return UploadGrid().Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(2).Value & ": " & r.Cells(6).Value)).ToArray()
    End Function

    <Fact>
    Public Sub AnUploadedWavIsListedWithItsNameAndSizeAndAFileThatIsNotAudioIsRefused()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.14.2")
        Dim dir = TempDir()
        Try
            ' True gives a project that accepts uploads and message actions. The offline test
            ' passes False and gets the offline refusal instead.
            NewProject("127.0.14.2", True)
            ShowList(T.Message)
            Dim text = IO.Path.Combine(dir, "notes.wav")
            IO.File.WriteAllText(text, "not audio")
            hGui_AudioMsgUploadList({Wav(dir, "Welcome", 2), text}, TGT.MAIN_CONTROLLER)
            ' Row 0001 shows the name without its extension, the size, "00:02" for 2 s, and the 24
            ' kHz rate.
            Assert.Equal({"Welcome", "94 " & R.KB, "00:02", "24 " & R.KilohercioAbr}, Cells("0001", C.NAME, C.SIZE, C.DURATION, C.SRATE))
            ' A text file with a .wav name is refused for its content, while the real WAV in the
            ' same upload still completes.
            Assert.Contains("notes.wav: " & R.NoValidoFormatoIncorrectoCodec, Uploads())
            Assert.Contains("Welcome.wav: " & R.Completado, Uploads())
            hGui_CloseProject(False)
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub StoredMessagesAreMarkedEditedDownloadedIdenticalAndDeletedUnlessMarked()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.14.2")
        Dim dir = TempDir()
        Try
            NewProject("127.0.14.2", True)
            ShowList(T.Message)
            Dim first = Wav(dir, "A", 1)
            hGui_AudioMsgUploadList({first, Wav(dir, "B", 1), Wav(dir, "C", 1)}, TGT.MAIN_CONTROLLER)
            hGui_AudioMsgSetAsEVAC(TGT.MAIN_CONTROLLER, "0001")
            hGui_AudioMsgSetAsALERT(TGT.MAIN_CONTROLLER, "0002")
            hGui_AudioMsgSetInfo(TGT.MAIN_CONTROLLER, "0002", "Hello", "alert")
            Assert.Equal("EVAC", Cells("0001", C.VA)(0))
            Assert.Equal({"ALERT", "Hello", "alert"}, Cells("0002", C.VA, C.NAME, C.DESC))
            Dim back = IO.Path.Combine(dir, "back.wav")
            ' WithWindows runs the download while AnswerFileDialog fills the save dialog with the
            ' back path.
            WithWindows(Sub() hGui_AudioMsgDownload(TGT.MAIN_CONTROLLER, "", "0001", "A"), Sub(f) AnswerFileDialog(f, back))
            Assert.Equal(IO.File.ReadAllBytes(first), IO.File.ReadAllBytes(back))
            Assert.Equal(R.TransferenciaArchivoCorrecta, TestApp.Answered().Last())
            ' Of the two messages asked for, only 0003 is deleted. 0001 is marked EVAC, so it
            ' stays, and the single error message lists it.
            hGui_AudioMsgDelete(TGT.MAIN_CONTROLLER, {"0001 EVAC", "0003 "})
            Assert.Null(Cells("0003", C.NAME))
            Assert.Equal("A", Cells("0001", C.NAME)(0))
            Assert.StartsWith(R.ErrorBorrarMensajesVA & vbCrLf & "0001 EVAC", TestApp.Answered().Single())
            hGui_CloseProject(False)
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub UploadQueueEntriesAreAbortedRetriedAndCleared()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.14.2")
        Dim dir = TempDir()
        Try
            Dim ctrl = NewProject("127.0.14.2", True)
            ' Each 340 s file is about 16 MB (340 × 48000 bytes), which keeps the queue busy so
            ' the third entry is still waiting when it is aborted.
            hGui_AudioMsgUploadList({Wav(dir, "Big1", 340), Wav(dir, "Big2", 340), Wav(dir, "Last", 1)}, TGT.MAIN_CONTROLLER)
            ' Entries are numbered from 1 in queue order, so 3 is Last.wav.
            hGui_AudioMsgAbortList({3UI}, {TGT.MAIN_CONTROLLER})
            Assert.Contains("Last.wav: " & R.Abortado, Uploads())
            hGui_AudioMsgRetryList({3UI}, {TGT.MAIN_CONTROLLER})
            Dim t0 = Date.Now
            ' Polls for up to 30 s while pumping the UI, so transfer events keep being handled.
            Do While ctrl.DLLReference.AudioRecordsTxActiveCount > 0 AndAlso Date.Now - t0 < TimeSpan.FromSeconds(30) : TestApp.Pump(200) : Loop
            Assert.Equal({"Big1.wav: " & R.Completado, "Big2.wav: " & R.Completado, "Last.wav: " & R.Completado}, Uploads())
            ' Entries 1 and 3 are removed from the window only. The unit still holds all three
            ' messages, as the next asserts show.
            hGui_AudioMsgClearFromQueue(TGT.MAIN_CONTROLLER, False, False, True, False, {1UI, 3UI}, {TGT.MAIN_CONTROLLER, TGT.MAIN_CONTROLLER})
            Assert.Equal({"Big2.wav: " & R.Completado}, Uploads())
            Assert.Equal(3, ctrl.DLLReference.NeoConfig.audioRecords.Length)
            hGui_CloseProject(False)
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>Chooses in the upload window's Quitar menu (Seleccionados: after selecting the row of that file).</summary>
    Private Shared Function Quitar(choice As String, Optional file As String = Nothing) As String()
        Dim g = UploadGrid(), up = clsNEOcGUI.frmUploadAudioFiles
        g.ClearSelection()
        ' Single throws when no row, or more than one row, has that file name.
        If file IsNot Nothing Then g.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(2).Value) = file).Selected = True
        ' The Quitar button is a non-public field that is reached through reflection. The choice
        ' is matched by its menu text.
        CType(up.GetType.GetField("ddbClear", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(up), ToolStripDropDownButton).DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = choice).PerformClick()
        Return Uploads()
    End Function

    <Fact>
    Public Sub EachQuitarChoiceRemovesJustItsEntriesFromTheUploadWindow()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.14.2")
        Dim dir = TempDir()
        Try
            Dim ctrl = NewProject("127.0.14.2", True)
            Dim gone = Wav(dir, "Gone", 1)
            hGui_AudioMsgUploadList({Wav(dir, "Big1", 340), Wav(dir, "Big2", 340), gone, Wav(dir, "Stop", 1), Wav(dir, "Done", 1)}, TGT.MAIN_CONTROLLER)
            ' The file is deleted after it was queued. The two big files ahead of it delay its
            ' send, so it fails with an unknown error.
            IO.File.Delete(gone)                                ' sent after the big ones: it fails
            ' Entry 4 is Stop.wav, aborted while still waiting behind the big files.
            hGui_AudioMsgAbortList({4UI}, {TGT.MAIN_CONTROLLER})
            TestApp.Wait(Function() ctrl.DLLReference.AudioRecordsTxActiveCount = 0, 30)
            Dim ok = {"Big1.wav: " & R.Completado, "Big2.wav: " & R.Completado}, done = "Done.wav: " & R.Completado
            Assert.Equal(ok.Concat({"Gone.wav: " & R.ErrorDesconocido, "Stop.wav: " & R.Abortado, done}), Uploads())
            ' Each choice removes only the entries with its own status, in the order shown:
            ' failed, aborted, the selected Done, then completed, which empties the list.
            Assert.Equal(ok.Concat({"Stop.wav: " & R.Abortado, done}), Quitar(R.Fallidos))
            Assert.Equal(ok.Concat({done}), Quitar(R.Abortados))
            Assert.Equal(ok, Quitar(R.Seleccionados, "Done.wav"))
            Assert.Empty(Quitar(R.Completados))
            hGui_CloseProject(False)
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub APresetSavedThenLoadedRestoresTheZonesAndExportsToAFileThatImportsBack()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.14.3")
        Dim dir = TempDir()
        Try
            Dim ctrl = NewProject("127.0.14.3", True)
            clsNEOcGUI.frmMain.viewProps.pShowViewItemList(clsFrmPropertyViewMain.viewItemList.Presets)
            hGui_ZoneEditVolume("0001", "-5")
            hGui_ZoneEditRouting("0001", "2:S02")
            ' The preset is saved with zone 1 at -5 and routed to source 2. The pauses let each
            ' change reach the unit before the next step.
            hGui_PresetsSaveCurrentPreset("Day", "open hours", TGT.MAIN_CONTROLLER)
            TestApp.Pump(1500)
            hGui_ZoneEditVolume("0001", "-20")
            hGui_ZoneEditRouting("0001", "0:")
            TestApp.Pump(1500)
            ' Loading preset 1 must bring back the -5 gain and source 2 that were overwritten just
            ' before.
            hGui_PresetsLoadPreset(1, TGT.MAIN_CONTROLLER)
            TestApp.Pump(1500)
            Assert.Equal({-5, 2}, {CInt(ctrl.DLLReference.NeoConfig.zm.zones(0).gain), CInt(ctrl.DLLReference.NeoConfig.zm.zones(0).source)})
            Assert.Equal(R.AvisoCargaPreset, TestApp.Answered().Single())
            Dim list = Ctls(Of DataGridView)(clsNEOcGUI.frmMain).First(Function(g) g.Visible AndAlso g.ColumnCount = 5)
            ' The factory preset's marker text is removed, so its row reads just "0000".
            Assert.Equal({"0000", "0001 Day open hours"}, list.Rows.Cast(Of DataGridViewRow).Select(Function(x) Trim(x.Cells(0).Value & " " & x.Cells(1).Value & " " & x.Cells(2).Value).Replace(" " & R.PresetDeFabrica, "")))
            Dim pre = IO.Path.Combine(dir, "Day.pre")
            WithWindows(Sub() hGui_PresetsExportPresetToFile(1, TGT.MAIN_CONTROLLER), Sub(f) AnswerFileDialog(f, pre))
            ' The exported .pre file must be byte-identical to preset01.cfg on the unit's card.
            Assert.Equal(IO.File.ReadAllBytes(pre), ReadFromUnit("127.0.14.3", "preset01.cfg"))
            WithWindows(Sub() hGui_PresetsImportPresetFromFile(TGT.MAIN_CONTROLLER), Sub(f) AnswerFileDialog(f, pre))
            TestApp.Pump(1500)
            hGui_PresetsDeletePreset(1, TGT.MAIN_CONTROLLER)
            TestApp.Pump(1500)
            ' After the import and the deletion of preset 1, only the imported copy is left, with
            ' id 2 and the name Day.
            Assert.Equal({"2:Day"}, ctrl.DLLReference.NeoConfig.presets.Select(Function(p) p.id & ":" & p.name))
            hGui_CloseProject(False)
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ''' <summary>A file of the unit's SD card, read through the device library.</summary>
    Private Shared Function ReadFromUnit(ip As String, file As String) As Byte()
        ' A temporary file is the local target of the card read. It is deleted once its bytes are
        ' read.
        Dim local = IO.Path.GetTempFileName()
        Using d As New MELDAREL.Device.NEO240EN()
            d.foConnect(ip, 60000, False, "test")
            Dim t0 = Date.Now
            Do While Not d.Connected AndAlso Date.Now - t0 < TimeSpan.FromSeconds(5) : TestApp.Pump(100) : Loop
            d.foUdpFileReadFromETXSD(file, IO.Path.GetDirectoryName(local), IO.Path.GetFileName(local))
            ' This loop measures from the same t0 as the connection wait, so both waits together
            ' last at most 10 s.
            Do While d.FileTransferStatus.recieving AndAlso Date.Now - t0 < TimeSpan.FromSeconds(10) : TestApp.Pump(100) : Loop
        End Using
        Dim b = IO.File.ReadAllBytes(local)
        IO.File.Delete(local)
        Return b
    End Function

    <Fact>
    Public Sub OfflineMessageAndPresetActionsGiveTheNotValidOfflineMessage()
        TestApp.Start()
        ' False gives an offline project, and no unit is started.
        NewProject("127.0.14.2", False)
        hGui_AudioMsgSetAsEVAC(TGT.MAIN_CONTROLLER, "0001")
        hGui_AudioMsgSetInfo(TGT.MAIN_CONTROLLER, "0001", "x", "")
        hGui_AudioMsgDelete(TGT.MAIN_CONTROLLER, {"0001 "})
        hGui_AudioMsgDownload(TGT.MAIN_CONTROLLER, "", "0001", "")
        hGui_PresetsSaveCurrentPreset("P", "", TGT.MAIN_CONTROLLER)
        hGui_PresetsLoadPreset(0, TGT.MAIN_CONTROLLER)
        ' Each of the six actions gives the same offline refusal, in order.
        Assert.Equal(Enumerable.Repeat(R.AccionNoPermitidaModoOffline, 6), TestApp.Answered())
        hGui_AudioMsgUploadList({"any.wav"}, TGT.MAIN_CONTROLLER)
        ' An upload gets a different message, the one for a controller that is not linked.
        Assert.Equal(R.ErrorControladorSistemaNoEnlazado, TestApp.Answered().Single())
        hGui_CloseProject(False)
    End Sub

    <Fact>
    Public Sub DownloadAsksForTheInternalFileNameOfTheMessage()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.14.2")
        Try
            NewProject("127.0.14.2", True)
            Dim names As New List(Of String)
            For Each id In {"EVAC", "ALERT", "7"}
                WithWindows(Sub() hGui_AudioMsgDownload(TGT.MAIN_CONTROLLER, "", id, Nothing),
                            Sub(f)
                                ' The second combo box of the save dialog holds the suggested
                                ' name. Cancel closes the dialog without downloading.
                                names.Add(Ctls(Of ComboBox)(f)(1).Text)
                                Ctls(Of Button)(f).First(Function(b) b.Text = "Cancel").PerformClick()
                            End Sub)
            Next
            ' EVAC maps to MSGEM.wav, ALERT to MSGAL.wav, and message 7 to MSG07.wav with a
            ' two-digit number.
            Assert.Equal({"MSGEM.wav", "MSGAL.wav", "MSG07.wav"}, names)
            hGui_CloseProject(False)
        Finally
            unit.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub AFileMissingFromAnUploadIsListedAsNotValidAndTheNextFileIsStillSent()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.14.2")
        Dim dir = TempDir()
        Try
            NewProject("127.0.14.2", True)
            ShowList(T.Message)
            ' The missing file comes first in the upload, yet Welcome is still sent and gets row
            ' 0001.
            hGui_AudioMsgUploadList({IO.Path.Combine(dir, "Missing.wav"), Wav(dir, "Welcome", 2)}, TGT.MAIN_CONTROLLER)
            Assert.Equal({"Welcome"}, Cells("0001", C.NAME))
            Assert.Contains("Missing.wav: " & R.NoValido & ": " & R.ErrorDesconocido, Uploads())
            Assert.Contains("Welcome.wav: " & R.Completado, Uploads())
            hGui_CloseProject(False)
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub
End Class

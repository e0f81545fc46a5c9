Imports NEOc
Imports Txt = NEOc.My.Resources.StringResources

''' <summary>Logs of the units: the viewer, and the LOG rules it rests on (unit stand-ins on 127.0.17.1-2).</summary>
Public Class LogTests

    ''' <summary>Opens the viewer of a log of the unit for n days; look runs once its download is over, then it closes.</summary>
    Private Shared Sub View(t As LOG.LogType, n As Integer, key As String, look As Action(Of Form, DataGridView))
        Dim hang = Date.Now.AddSeconds(60)
        TestApp.OnWindow = Sub(f)
                               If Not f.Enabled OrElse clsNEOcGUI.frmDialog.Visible OrElse mdlLogs.logTransferStatus <> mdlFileTransfers.TransferStatusType.Idle Then
                                   If Date.Now > hang Then TestApp.Answer(DialogResult.Cancel)   ' a download that never ends
                                   Return
                               End If
                               look(f, GridOf(f, 6))
                               f.Close()
                           End Sub
        clsNEOcGUI.frmMain.viewProps.viewLogList.pOpenLogViewer(t, n, "NEO8060", key)
        TestApp.OnWindow = Nothing
    End Sub

    ''' <summary>A new project with the unit at 127.0.17.1 as its controller, imported from the unit.</summary>
    Private Shared Function ImportedController() As NEO
        hGui_NewProject()
        hGui_AddNewEquipment("neomaster", "127.0.17.1", STR_SYS_CTRL_8060, True)
        Dim neo = General.Sistema.getEquipmentNEO(Sys.SYSCTRL_SELECTION.MAIN_CONTROLLER)
        Wait(Function() neo.DLLReference.Connected AndAlso Not clsNEOcGUI.frmDialog.Visible)
        hGui_ImportSystemFromProject()
        Return neo
    End Function

    ''' <summary>The viewer's grid of records (6 columns) or of saved files (7).</summary>
    Private Shared Function GridOf(f As Form, columns As Integer) As DataGridView
        Return f.Controls.Find("dgvShowInfo", True).Cast(Of DataGridView).First(Function(g) g.Columns.Count = columns)
    End Function

    Private Shared Function Texts(grid As DataGridView) As String()
        Return grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(2).Value)).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub ViewerShowsTheDaysAskedForAndTheSavedTextAndJsonReopenWithTheSameRecords()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.17.1")
        Dim saved = IO.Path.Combine(mdlProjectManagement.DEFAULT_LOG_FILES_FULLPATH, "logtest-" & Guid.NewGuid().ToString("N"))
        Try
            Dim neo = ImportedController()
            ' Faults the unit logs 5 and 2 days ago and today, each with its own text.
            Dim dll = neo.DLLReference
            For Each d In {5, 2, 0}
                dll.foSetTime(Date.Today.AddDays(-d).AddHours(12))
                dll.foSetPowerSupervisionEnable(d = 5, d = 2, d = 0, True)
            Next
            dll.foSetTime()
            Wait(Function() dll.OnDate() AndAlso Not clsNEOcGUI.frmDialog.Visible)   ' no wait notice of the pages up
            TestApp.Answered()

            Dim shown As String() = Nothing
            View(LOG.LogType.LOG_TYPE_FLT, 2, neo.Key, Sub(f, grid)
                                                           shown = Texts(grid)
                                                           mdlLogs.neoLog.Log2Txt(saved & ".txt")
                                                           mdlLogs.neoLog.Log2Json(saved & "." & mdlProjectManagement.EXTENSION_FILE_LOG)
                                                       End Sub)
            Assert.Contains("in_status power supervision False True False", shown)
            Assert.Contains("in_status power supervision False False True", shown)
            Assert.DoesNotContain("in_status power supervision True False False", shown)
            Dim text = IO.File.ReadAllText(saved & ".txt")
            Assert.Contains("[last 2 days]", text)
            Assert.All(shown, Sub(s) Assert.Contains(s, text))
            Assert.DoesNotContain("True False False", text)

            ' All days in the viewer, then the saved file loaded back into it.
            Dim all As String() = Nothing, reopened As String() = Nothing
            View(LOG.LogType.LOG_TYPE_FLT, 0, neo.Key, Sub(f, grid)
                                                           all = Texts(grid)
                                                           Dim files = GridOf(f, 7)
                                                           files.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(2).Value) = IO.Path.GetFileName(saved) & "." & mdlProjectManagement.EXTENSION_FILE_LOG).Selected = True
                                                           f.Controls.Find("tsToolBar", True).Cast(Of ToolStrip).SelectMany(Function(b) b.Items.Cast(Of ToolStripItem)).First(Function(b) b.Text = Txt.Cargar).PerformClick()
                                                           reopened = Texts(grid)
                                                       End Sub)
            Assert.Contains("in_status power supervision True False False", all)
            Assert.Equal(shown, reopened)

            ' A log the unit does not have: the transfer is refused with the program's message.
            dll.foUdpFileDeleteFromETXSD(LOG.LOG.DEFAULT_EMERGENCY_LOG_FILENAME)
            TestApp.Answered()
            View(LOG.LogType.LOG_TYPE_EMG, 0, neo.Key, Sub(f, grid) Return)
            Assert.Contains(Txt.TransferenciaArchivoFallida, TestApp.Answered())
        Finally
            TestApp.OnWindow = Nothing
            TestApp.Pump(1500)   ' the download status timer stops itself on its next tick
            For Each f In IO.Directory.GetFiles(mdlProjectManagement.DEFAULT_LOG_FILES_FULLPATH, IO.Path.GetFileName(saved) & ".*") : IO.File.Delete(f) : Next
            If General.Sistema IsNot Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.Online Then hGui_UnlinkSystemFromProject()
            hGui_CloseProject(False)
            TestApp.Answered()
            unit.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub LogDownloadProgressDialogShowsItsMessageAsItAppears()
        TestApp.Start()
        Dim unit = TestApp.StartUnit("127.0.17.1")
        Dim above As String = Nothing
        Dim appears As EventHandler = Sub(sender, e)
                                          If above Is Nothing AndAlso clsNEOcGUI.frmDialog.Visible AndAlso clsNEOcGUI.frmDialog.pnlProgressBarContainer.Visible Then above = clsNEOcGUI.frmDialog.lblProgressTextOver.Text
                                      End Sub
        Try
            Dim neo = ImportedController()
            Wait(Function() neo.DLLReference.OnDate() AndAlso Not clsNEOcGUI.frmDialog.Visible)
            TestApp.Answered()
            AddHandler clsNEOcGUI.frmDialog.VisibleChanged, appears
            View(LOG.LogType.LOG_TYPE_FLT, 0, neo.Key, Sub(f, grid) Return)
            ' The bar covers the message text: the message is the text above the bar.
            Assert.Equal(Txt.TiempoTranscurrido & ":", above)
        Finally
            RemoveHandler clsNEOcGUI.frmDialog.VisibleChanged, appears
            TestApp.OnWindow = Nothing
            TestApp.Pump(1500)   ' the download status timer stops itself on its next tick
            If General.Sistema IsNot Nothing AndAlso General.Sistema.WorkMode = Sys.WorkingMode.Online Then hGui_UnlinkSystemFromProject()
            hGui_CloseProject(False)
            TestApp.Answered()
            unit.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub UserLogOfAUnitIsDecodedFilteredByDaysAndExportedAsTextAndJson()
        Dim unit = TestApp.StartUnit("127.0.17.2")
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "logtest-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Try
            Using neo As New MELDAREL.Device.NEO240EN()
                neo.foConnect("127.0.17.2", 60000, False, "logtest")
                Wait(Function() neo.Connected)
                ' The unit logs each change of its clock: just before and at the start of the day 2 days ago.
                neo.foSetTime(Date.Today.AddDays(-2).AddSeconds(-1))
                neo.foSetTime(Date.Today.AddDays(-2))
                neo.foSetTime()
                Dim l As New LOG.LOG
                Dim done = False
                AddHandler l.FileDownloadFinished, Sub() done = True
                l.DownloadFile(neo, LOG.LogType.LOG_TYPE_PA, "NEO8060", "127.0.17.2", dir, "")
                Wait(Function() done)

                ' Every line of user.log is a record, newest first, numbered in file order.
                Dim records = l.log.Cast(Of LOG.LogRecord).ToList()
                Dim clock = records.Where(Function(r) r.text = "Hora ajustada").ToList()
                Assert.Equal(3, clock.Count)
                Assert.Equal(records.OrderByDescending(Function(r) r.fecha).Select(Function(r) r.index), records.Select(Function(r) r.index))
                Assert.Equal(Date.Today.AddDays(-2).AddSeconds(-1), clock(2).fecha)
                Assert.Equal(Date.Today.AddDays(-2), clock(1).fecha)

                ' Today and the 2 days before: from the start of the day 2 days ago.
                Dim kept = l.LogOfLastNDays(2).Cast(Of LOG.LogRecord).ToList()
                Assert.Equal(records.Count - 1, kept.Count)
                Assert.DoesNotContain(kept, Function(r) r.fecha < Date.Today.AddDays(-2))
                Assert.Equal(kept.Count, l.LogBetweenDates(Date.Today.AddDays(-2), Date.Today).Count)
                Assert.Equal(records.Count, l.LogOfLastNDays(0).Count)

                ' The text and JSON files hold the records of the days asked for last.
                l.LogOfLastNDays(2)
                Dim text = l.Log2Txt(IO.Path.Combine(dir, "log.txt"))
                Assert.StartsWith("NEO8060 [127.0.17.2] - LOG_TYPE_PA [last 2 days]", text)
                Assert.Contains(clock(1).index.ToString("0000") & " , " & clock(1).fecha.ToString("dd/MM/yyyy HH:mm:ss") & " , Hora ajustada", text)
                Assert.DoesNotContain(clock(2).index.ToString("0000") & " , ", text)
                l.Log2Json(IO.Path.Combine(dir, "log.json"))
                Dim json = l.Json2Log(IO.Path.Combine(dir, "log.json"))
                Assert.Equal(LOG.LogType.LOG_TYPE_PA, json.logType)
                Assert.Equal(2, json.numberOfDays)
                Assert.Equal(kept.Select(Function(r) r.index & r.text & r.fecha.ToString("s")), json.data.Select(Function(r) r.index & r.text & r.fecha.ToString("s")))
            End Using
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub AUserLogThatCantBeDecodedEndsItsDownloadWithAnErrorAndTheNextDownloadIsDecoded()
        Dim unit = TestApp.StartUnit("127.0.17.3")
        Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "logtest-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Try
            Using neo As New MELDAREL.Device.NEO240EN()
                neo.foConnect("127.0.17.3", 60000, False, "logtest")
                Wait(Function() neo.Connected)
                neo.foSetTime()     ' the unit logs it in its own user log
                ' A user log of more lines than a record can number (65535) on the unit's card
                ' (short lines of three fields, each one a record).
                Dim big = IO.Path.Combine(dir, "long.log")
                IO.File.WriteAllLines(big, Enumerable.Repeat("x.x.x", 65536))
                Dim sent = False
                AddHandler neo.udp_file_transfer_ok, Sub() sent = True
                neo.foUdpFileWriteToETXSD(big)
                Wait(Function() sent)
                Dim l As New LOG.LOG
                Dim done = False, failed = False
                AddHandler l.FileDownloadFinished, Sub() done = True
                AddHandler l.FileDownloadError, Sub() failed = True
                l.DownloadFile(neo, LOG.LogType.LOG_TYPE_PA, "NEO8060", "127.0.17.3", dir, "long.log")
                Wait(Function() done OrElse failed, 30)
                Assert.True(failed)
                Assert.False(done)

                ' The unit's own user log, downloaded next, is decoded.
                Wait(Function() neo.Connected)      ' the link may have missed a ping during the long transfer
                failed = False
                l.DownloadFile(neo, LOG.LogType.LOG_TYPE_PA, "NEO8060", "127.0.17.3", dir, "")
                Wait(Function() done OrElse failed)
                Assert.True(done)
                Assert.Contains(l.log.Cast(Of LOG.LogRecord), Function(r) r.text = "Hora ajustada")
            End Using
        Finally
            unit.Kill()
            IO.Directory.Delete(dir, True)
        End Try
    End Sub
End Class

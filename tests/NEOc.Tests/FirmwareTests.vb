Imports NEOc
Imports Res = NEOc.My.Resources.Resources

''' <summary>Firmware update of units found by the firmware window's search (unit stand-in on 127.0.17.3).</summary>
Public Class FirmwareTests

    ''' <summary>A firmware file: its first line, then size bytes of image.</summary>
    Private Shared Function FwFile(header As String, Optional size As Integer = 100000) As String
        Dim f = IO.Path.Combine(IO.Path.GetTempPath(), "fwtest-" & Guid.NewGuid().ToString("N") & ".nfw")
        Using s As New IO.FileStream(f, IO.FileMode.Create)
            ' The header is written as ASCII followed by a single LF, as the first line of the
            ' file.
            Dim h = Text.Encoding.ASCII.GetBytes(header & vbLf)
            s.Write(h, 0, h.Length)
            ' SetLength extends the file to the header plus size bytes without writing them, which
            ' gives the image size cheaply.
            s.SetLength(h.Length + size)
        End Using
        Return f
    End Function

    Private Shared Sub Update(dev As clsFormFirmware.FirmwareDevices, file As String, ip As String)
        ' The timer fires once after 60 s and answers Cancel, so a request stuck on a dialog
        ' cannot hang the test; disposing it when the request returns stops it from firing later.
        Using hang As New Threading.Timer(Sub(o) TestApp.Answer(DialogResult.Cancel), Nothing, 60000, Threading.Timeout.Infinite)
            mdlFirmwareUpdates.hGui_FirmwareDeviceUpdateRequest(dev, clsFormFirmware.FirmwareAction.Update, {ip}, file)
        End Using
        ' Each firmware file is removed once its request ends, whatever the result.
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SendsFirmwareForTheUnitsModelRefusesAnotherModelAndStopsWhenCancelled()
        TestApp.Start()
        Const ip = "127.0.17.3"
        Dim unit = TestApp.StartUnit(ip, 0)   ' NEO8060, firmware 8060-3.04
        Try
            mdlDiscover.hGui_DiscoverThis(ip)
            ' The update needs the unit to be both discovered and on date, so the test waits for
            ' both.
            Wait(Function() mdlDiscover.colOnlineNeoMasters.ContainsKey(ip) AndAlso mdlDiscover.colOnlineNeoMasters(ip).OnDate())
            Dim neo = mdlDiscover.colOnlineNeoMasters(ip)
            ' Discovery messages are drained so that only the update's answers are checked.
            TestApp.Answered()

            ' Sent with progress (hNEO_CheckFirmwareUpload ends the wait); the unit restarts with it.
            Update(clsFormFirmware.FirmwareDevices.NeoMasterDevice, FwFile("NEOFW 8060 3.10"), ip)
            Assert.Contains(Res.Dispositivo & ": " & ip & vbNewLine & Res.TransferenciaArchivoCorrecta, TestApp.Answered())
            ' The unit reports the new version only after it restarts, so the test waits for it.
            Wait(Function() neo.ApVer = "8060-3.10")
            Assert.Equal("8060-3.10", neo.ApVer)

            ' Firmware of another model is refused before anything is sent.
            Wait(Function() neo.OnDate())
            Update(clsFormFirmware.FirmwareDevices.NeoMasterDevice, FwFile("NEOFW 4500 3.20"), ip)
            ' For another model the refusal names the unit's address first.
            Assert.Contains(ip & " : " & NEOc.My.Resources.StringResources.ErrorFicheroFirmwareModeloIncorrecto, TestApp.Answered())

            ' Cancel on the progress dialog: the transfer stops and the unit keeps its firmware.
            TestApp.Answer(DialogResult.Yes, DialogResult.Cancel)
            ' A 96 MiB image keeps the transfer running long enough for Cancel to stop it midway.
            Update(clsFormFirmware.FirmwareDevices.NeoMasterDevice, FwFile("NEOFW 8060 3.30", 96 * 1024 * 1024), ip)
            Wait(Function() Not neo.FileTransferStatus.sending, 5)
            TestApp.Pump(2000)
            ' After the extra pump the transfer must still be stopped, and the version stays the
            ' one sent before.
            Assert.False(neo.FileTransferStatus.sending)
            Assert.Equal("8060-3.10", neo.ApVer)
        Finally
            mdlFirmwareUpdates.hGui_FirmwareDeviceDiscoverStop()
            TestApp.Answered()
            unit.Kill()
            ' The unit's working folder is read from the --dir argument of its process and removed
            ' with its contents.
            Dim dir = Text.RegularExpressions.Regex.Match(unit.StartInfo.Arguments, "--dir ""([^""]+)""").Groups(1).Value
            If IO.Directory.Exists(dir) Then IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub RefusesAFileThatIsNotFirmwareForTheDevice()
        TestApp.Start()
        TestApp.Answered()
        ' Each request here is refused before any unit is contacted, so no unit runs at this
        ' address.
        Update(clsFormFirmware.FirmwareDevices.Unknowm, FwFile("NEOFW 8060 3.10"), "127.0.17.9")
        Update(clsFormFirmware.FirmwareDevices.NeoMasterDevice, FwFile("MZ not firmware"), "127.0.17.9")
        Update(clsFormFirmware.FirmwareDevices.NeoExtensionDevice, FwFile("NEOFRONT 1.20"), "127.0.17.9")   ' front panel: controllers only
        ' Exactly these three messages, in call order, show a refusal for an unknown device, for a
        ' file that is not firmware, and for controller firmware given to another device type.
        Assert.Equal({Res.ErrorModeloDeEquipoDesconocido, Res.ErrorFicheroFirmwareNoValido, Res.ErrorFicheroFirmwareModeloIncorrecto}, TestApp.Answered())
    End Sub

    <Fact>
    Public Sub UnitFirmwareOlderThanTheOldestSupportedIsIncompatible()
        ' 139 is refused and 140 accepted, which puts the oldest supported version at exactly 140.
        Assert.False(mdlOffline.fbCheckCompatibleEtxFirmware(139))
        Assert.True(mdlOffline.fbCheckCompatibleEtxFirmware(140))
        Assert.True(mdlOffline.fbCheckCompatibleEtxFirmware(0))   ' version not known yet
    End Sub
End Class

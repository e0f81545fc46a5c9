Imports NEOc
Imports Txt = NEOc.My.Resources.StringResources
Public Class ScratchH18
    <Fact>
    Public Sub S()
        Dim key = NewSystem().Key
        OpenPage(key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_COBRANET_SOURCES)
        Dim d = clsNEOcGUI.frmDialog
        Console.WriteLine("dlg vis=" & d.Visible & " wait=" & d.fbIsWaiting() & " txt=" & d.lblDialogText.Text)
        hGui_NeoCobranetAddSource("Radio", "", Nothing, "1", "", "")
        Console.WriteLine("CN ans=" & String.Join("|", TestApp.Answered()))
        Dim units = GoOnline()
        IO.File.WriteAllText(IO.Path.Combine(UnitDir(units(0)), "lines.txt"), "50" & vbLf & "8" & vbLf)
        OpenPage(Ctrl().Key, clsFrmPropertyFiltersView.FILTER_DEV_NEOMASTER_SPKLN)
        hGui_CalibrateSpeakerLinesImpedance(Ctrl().Key, {"1"})
        TestApp.Pump(2500)
        Dim dll = Ctrl().DLLReference
        Console.WriteLine("SPK online=" & dll.Online & " conn=" & dll.Connected & " r=" & dll.foGetAmpSupervisionData(1)("state") & " ch=" & dll.ampSupervisionData.ch.Length & " acc=" & dll.ampSupervisionData.ch(0).accuracy & " z=" & dll.ampSupervisionData.ch(0).zSense_mean)
        Console.WriteLine("ROW " & String.Join("|", Row("0001")).Replace(vbCrLf, "~"))
        Close(units)
    End Sub
End Class

' Unit stand-in: plays one NEO unit (controller or extension) on a loopback address, so that the
' program's discovery and the device library stand-in have a unit to talk to. It is not the unit.
' Usage: NEOUnit.exe [--ip 127.0.0.1] [--dir folder] [--name text] [--model n]  (n: index of UnitServer.ModelNames)
Imports System.Net

Module Program
    Sub Main(args As String())
        Dim unit As New UnitServer()
        For i As Integer = 0 To args.Length - 2
            Select Case args(i).ToLowerInvariant()
                Case "--ip" : unit.Ip = args(i + 1)
                Case "--dir" : unit.Folder = args(i + 1)
                Case "--name" : unit.Name = args(i + 1)
                Case "--model" : unit.Model = CInt(args(i + 1))
            End Select
        Next
        unit.Run()
    End Sub
End Module

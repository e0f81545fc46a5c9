' Unit stand-in (see Program.vb): the state of the unit and the UDP port it answers on.
' Discovery.vb answers the program's discovery commands; Device.vb answers the device library.
Imports System.Net
Imports System.Net.Sockets

Partial Public Class UnitServer
    Public Const UNIT_PORT As Integer = 60000

    Public Ip As String = "127.0.0.1"
    Public Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "neounit")
    Public Name As String = "NEO"
    Public Model As Integer = 0
    Public Mac As String
    Public Serial As String
    Public FwVersion As String = "3.04"      ' becomes "<model>-3.04" (e.g. 8060-3.04) at the start
    Public Key As String = "00000000-0000-0000-0000-000000000000"

    Private sck As UdpClient

    ''' <summary>Answers every datagram that reaches Ip:60000 until the process ends.</summary>
    Public Sub Run()
        Dim b As Byte() = IPAddress.Parse(Ip).GetAddressBytes()
        If Mac Is Nothing Then Mac = String.Format("00:1E:C0:{0:X2}:{1:X2}:{2:X2}", b(1), b(2), b(3))
        If Serial Is Nothing Then Serial = String.Format("NEO{0:000}{1:000}", b(2), b(3))
        IO.Directory.CreateDirectory(Folder)
        StartDevice()
        Rebind()
        Console.WriteLine("NEO unit stand-in '{0}' on {1}:{2}, folder {3}", Name, Ip, UNIT_PORT, Folder)
        Do
            Dim remote As New IPEndPoint(IPAddress.Any, 0)
            Dim data As Byte()
            Try
                data = sck.Receive(remote)
            Catch ex As SocketException
                Continue Do
            Catch ex As ObjectDisposedException
                Continue Do
            End Try
            Dim reply As Byte() = If(IsDiscoveryPacket(data), HandleDiscovery(data, remote), HandleDevice(data, remote))
            If reply IsNot Nothing AndAlso reply.Length > 0 Then sck.Send(reply, reply.Length, remote)
        Loop
    End Sub

    ''' <summary>Binds to Ip:60000 again, after a change of address.</summary>
    Public Sub Rebind()
        Dim old = sck
        sck = New UdpClient()
        sck.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        sck.EnableBroadcast = True
        sck.Client.Bind(New IPEndPoint(IPAddress.Parse(Ip), UNIT_PORT))
        If old IsNot Nothing Then old.Close()
    End Sub
End Class

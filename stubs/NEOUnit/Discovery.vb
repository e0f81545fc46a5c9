' Unit stand-in, discovery side (see Program.vb): stands for the part of a NEO unit's firmware that
' answers the program's discovery on UDP 60000 (clsDiscover and MELDAREL.Tools.MELDAREL_Discover):
' the discovery request (&H4E2F) with the unit's model, key, MAC, serial, firmware version and name,
' the key that the program assigns (&H7557), and identify, change of IP and factory reset sent to
' the unit's MAC. It is not the unit: identify is written to the console.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Partial Public Class UnitServer
    Public Const CMD_DISCOVER As UShort = &H4E2F
    Public Const CMD_SET_KEY As UShort = &H7557
    Public Const CMD_IDENTIFY As UShort = &H4944
    Public Const CMD_SET_IP As UShort = &H4950
    Public Const CMD_FACTORY_RESET As UShort = &H4652
    Public Const NULL_KEY As String = "00000000-0000-0000-0000-000000000000"

    ''' <summary>Model text reported for each value of Model (the program's inner model names).</summary>
    Public Shared ReadOnly ModelNames As String() = {"NEO8060", "NEO8060+", "NEO8120", "NEO8250", "NEO8250+",
        "NEO4250", "NEO4250+", "NEO4500", "NEO4500+", "NEO4500L", "NEO4500L+"}

    ' A unit on a network hears the program's broadcast; a socket bound to 127.0.0.x does not. So
    ' every stand-in also binds 255.255.255.255:60000 (shared) and answers from its own address.
    Private ReadOnly broadcastListener As Thread = StartBroadcastListener()

    ''' <summary>A request: length, command, RW, checksum of the other bytes, then the data.</summary>
    Public Function IsDiscoveryPacket(data As Byte()) As Boolean
        If data Is Nothing OrElse data.Length < 6 OrElse data.Length <> 6 + data(0) * 256 + data(1) Then Return False
        Dim sum As Integer = 0
        For i As Integer = 0 To data.Length - 1
            If i <> 5 Then sum += data(i)
        Next
        Select Case CUShort(data(2) * 256 + data(3))
            Case CMD_DISCOVER, CMD_SET_KEY, CMD_IDENTIFY, CMD_SET_IP, CMD_FACTORY_RESET
                Return sum Mod 256 = data(5)
        End Select
        Return False
    End Function

    ''' <summary>Returns the discovery reply, or Nothing for the commands that get no answer.</summary>
    Public Function HandleDiscovery(data As Byte(), remote As IPEndPoint) As Byte()
        SyncLock Me
            Dim param As Byte() = data.Skip(6).ToArray()
            Dim command As UShort = CUShort(data(2) * 256 + data(3))
            If command = CMD_DISCOVER Then Return BuildDiscoverReply(data(4))
            If command = CMD_SET_KEY Then
                Key = Encoding.ASCII.GetString(param)
                Console.WriteLine("key set to {0} by {1}", Key, remote)
                Return Nothing
            End If
            ' The other commands name the unit by its MAC.
            If param.Length < 6 OrElse BitConverter.ToString(param, 0, 6).Replace("-", ":") <> Mac Then Return Nothing
            Select Case command
                Case CMD_IDENTIFY
                    Console.WriteLine("IDENTIFY: unit '{0}' ({1}) shows itself", Name, Ip)
                Case CMD_SET_IP
                    If param.Length < 10 Then Return Nothing
                    Dim newIp As New IPAddress(param.Skip(6).Take(4).ToArray())
                    Try
                        ' The stand-in can only take an address of this machine.
                        Using probe As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                            probe.Bind(New IPEndPoint(newIp, 0))
                        End Using
                    Catch ex As SocketException
                        Console.WriteLine("change of IP to {0} refused: not an address of this machine", newIp)
                        Return Nothing
                    End Try
                    Console.WriteLine("IP changed from {0} to {1}", Ip, newIp)
                    Ip = newIp.ToString()
                    Rebind()
                Case CMD_FACTORY_RESET
                    Console.WriteLine("FACTORY RESET of unit '{0}' ({1})", Name, Ip)
                    Key = NULL_KEY
                    Name = "NEO"
            End Select
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>8-byte header (length, command, RW, checksum, 0, 0), then the unit's data.</summary>
    Private Function BuildDiscoverReply(rw As Byte) As Byte()
        Dim body As New List(Of Byte)
        Dim text = Sub(s As String)
                       body.AddRange(Encoding.ASCII.GetBytes(s))
                       body.Add(0)
                   End Sub
        text(If(Model >= 0 AndAlso Model < ModelNames.Length, ModelNames(Model), "NEO"))
        text(Key.PadRight(36).Substring(0, 36))
        body.AddRange(Mac.Split(":"c).Select(Function(x) Convert.ToByte(x, 16)))
        body.Add(0)
        text(Serial)
        text("")
        text(FwVersion)
        text(Name)
        text("")
        Dim reply As New List(Of Byte) From {CByte(body.Count \ 256), CByte(body.Count Mod 256), &H4E, &H2F, rw, 0, 0, 0}
        reply.AddRange(body)
        reply(5) = CByte(reply.Sum(Function(b) CInt(b)) Mod 256)
        Return reply.ToArray()
    End Function

    Private Function StartBroadcastListener() As Thread
        Dim t As New Thread(AddressOf ListenBroadcast) With {.IsBackground = True}
        t.Start()
        Return t
    End Function

    Private Sub ListenBroadcast()
        Dim listener As New UdpClient()
        Try
            listener.Client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
            listener.Client.Bind(New IPEndPoint(IPAddress.Broadcast, UNIT_PORT))
        Catch ex As SocketException
            Console.WriteLine("broadcasts not heard: {0}", ex.Message)
            Return
        End Try
        Do
            Dim remote As New IPEndPoint(IPAddress.Any, 0)
            Try
                Dim data As Byte() = listener.Receive(remote)
                If sck Is Nothing OrElse Not IsDiscoveryPacket(data) Then Continue Do
                Dim reply As Byte() = HandleDiscovery(data, remote)
                If reply IsNot Nothing Then sck.Send(reply, reply.Length, remote)
            Catch ex As SocketException
            Catch ex As ObjectDisposedException
            End Try
        Loop
    End Sub
End Class

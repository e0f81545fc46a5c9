' Stand-in for the maker's eCloud gRPC bridge MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient, which can't be
' had. It connects to a core system of the eCloud stand-in's accounts file (FireBaseClient's
' eCloudAccounts.xml) when e-mail, password, account and system match the file. The core's network is
' then the unit addresses that the system names there (the NEO unit stand-ins, UDP 60000): discovery
' sends them the program's own request (command 0x4E2F, as clsDiscover builds it) and reports the
' replies; a UDP data stream is a relay on 127.0.0.1 between the program and one unit; identify,
' change of IP and factory reset are sent to the unit in the same frame.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks
Imports FireBaseClient

Namespace MELDAREL.eCloud.L4ToGrpc

    Public Class L4ToGrpcClient
        Implements IDisposable

        Public Enum TConnectionResult
            Unknown
            Success
            ConnectionSuccessful
            Connection
            Validation
            ECloudAuthentication
            ECloudConnection
            ECloudSocket
            ECloudParams
            ECoreAuthentication
            ECoreConnection
            ECoreSocket
            ECoreParams
            ECorePerfilNotCompatibleVersion
        End Enum

        ''' <summary>Raised on a pool thread for every reply to a discovery request.</summary>
        Public Event DeviceDiscovered(sender As Object, dd As Core.DiscoveredPlusDevice)

        Private Const UNIT_PORT As Integer = 60000
        Private Const UDP_GET As Byte = 1
        Private Const UDP_SET As Byte = 2
        Private Const CMD_GET_DISCOVER As Integer = &H4E2F
        Private Const CMD_SET_KEY As Integer = &H7557
        ' Unit commands of the discovery port; data: the unit's MAC (6 bytes), for SET_IP then the new address (4 bytes).
        Private Const CMD_IDENTIFY As Integer = &H4944
        Private Const CMD_SET_IP As Integer = &H4950
        Private Const CMD_FACTORY_RESET As Integer = &H4652
        Private Const NULL_KEY As String = "00000000-0000-0000-0000-000000000000"

        Private ReadOnly _sync As New Object()
        Private _units As New List(Of String)
        Private ReadOnly _streams As New Dictionary(Of String, UdpRelay)
        Private _discovery As UdpClient

        Public ReadOnly Property Connected As Boolean
        Public ReadOnly Property CoreName As String
        Public ReadOnly Property CoreSerialNumber As String
        Public ReadOnly Property CoreUser As String

#Region "Connection"

        Public Function ConnectToCoreService(user As String, password As String, userId As String, coreSN As String, coreId As String, coreVersion As String,
                                             appLevel As Core.tAppLevel, Optional cancellation As CancellationToken = Nothing) As Task(Of TConnectionResult)
            Return Task.Run(
                Function()
                    Dim data As CloudData
                    Try
                        data = CloudData.Load()
                    Catch ex As Exception
                        Return TConnectionResult.ECloudConnection
                    End Try
                    Dim login = data.FindLogin(user, password)
                    If login Is Nothing Then Return TConnectionResult.ECloudAuthentication
                    If Not CloudData.Accounts(login).Any(Function(a) a.userUid = userId) Then Return TConnectionResult.ECoreAuthentication
                    Dim sys = data.Systems(userId).FirstOrDefault(Function(s) CloudData.A(s, "uid") = coreId AndAlso CloudData.A(s, "serialNumber") = coreSN)
                    If sys Is Nothing Then Return TConnectionResult.ECoreParams
                    SyncLock _sync
                        _CoreName = CloudData.A(sys, "name")
                        _CoreSerialNumber = coreSN
                        _CoreUser = user
                        _units = CloudData.Units(sys).ToList()
                        _Connected = True
                    End SyncLock
                    Return TConnectionResult.ConnectionSuccessful
                End Function)
        End Function

        Public Function DisconnectFromCoreService() As Task
            Return Task.Run(AddressOf Disconnect)
        End Function

        Public Function Finish() As Task(Of Boolean)
            Return Task.Run(Function()
                                Disconnect()
                                Return True
                            End Function)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub

        Private Sub Disconnect()
            StopDiscoverDevices()
            SyncLock _sync
                For Each relay In _streams.Values
                    relay.Close()
                Next
                _streams.Clear()
                _Connected = False
            End SyncLock
        End Sub

#End Region

#Region "UDP data streams"

        ''' <summary>Opens (or finds) the relay to ip:port; localPort is its port on 127.0.0.1.</summary>
        Public Function AddUdpDataStream(ip As String, port As Integer, ByRef localPort As Integer) As Boolean
            SyncLock _sync
                If Not Connected Then Return False
                Dim relay As UdpRelay = Nothing
                If Not _streams.TryGetValue(StreamKey(ip, port), relay) Then
                    Dim address As IPAddress = Nothing
                    If Not IPAddress.TryParse(ip, address) Then Return False
                    relay = New UdpRelay(New IPEndPoint(address, port))
                    _streams.Add(StreamKey(ip, port), relay)
                End If
                localPort = relay.LocalPort
                Return True
            End SyncLock
        End Function

        Public Function GetUdpDataStreamLocalPort(ip As String, port As Integer, ByRef localPort As Integer) As Boolean
            SyncLock _sync
                Dim relay As UdpRelay = Nothing
                If Not _streams.TryGetValue(StreamKey(ip, port), relay) Then Return False
                localPort = relay.LocalPort
                Return True
            End SyncLock
        End Function

        ''' <summary>True when the stream exists; active tells whether it still relays.</summary>
        Public Function GetUdpDataStreamStatus(ip As String, port As Integer, ByRef active As Boolean) As Boolean
            SyncLock _sync
                Dim relay As UdpRelay = Nothing
                If Not _streams.TryGetValue(StreamKey(ip, port), relay) Then Return False
                active = relay.Active
                Return True
            End SyncLock
        End Function

        ''' <summary>Opens the stream again on its local port when it stopped relaying.</summary>
        Public Sub StartUdpDataStream(ip As String, port As Integer)
            SyncLock _sync
                Dim relay As UdpRelay = Nothing
                If _streams.TryGetValue(StreamKey(ip, port), relay) AndAlso Not relay.Active Then
                    _streams(StreamKey(ip, port)) = New UdpRelay(relay.Unit, relay.LocalPort)
                End If
            End SyncLock
        End Sub

        Public Sub RemoveUdpDataStream(ip As String, port As Integer, Optional wait As Boolean = False)
            SyncLock _sync
                Dim relay As UdpRelay = Nothing
                If _streams.TryGetValue(StreamKey(ip, port), relay) Then
                    relay.Close()
                    _streams.Remove(StreamKey(ip, port))
                End If
            End SyncLock
        End Sub

        Private Shared Function StreamKey(ip As String, port As Integer) As String
            Return ip & ":" & port
        End Function

        ''' <summary>127.0.0.1:LocalPort to and from one unit: what the program sends goes to the unit, the unit's answers go back to the program's last sender.</summary>
        Private NotInheritable Class UdpRelay
            Private ReadOnly _sock As UdpClient
            Private _program As IPEndPoint
            Private _closed As Boolean
            Friend ReadOnly Unit As IPEndPoint
            Friend ReadOnly LocalPort As Integer
            Friend Active As Boolean = True

            Friend Sub New(unit As IPEndPoint, Optional localPort As Integer = 0)
                Me.Unit = unit
                _sock = New UdpClient(New IPEndPoint(IPAddress.Loopback, localPort))
                Me.LocalPort = CType(_sock.Client.LocalEndPoint, IPEndPoint).Port
                Dim t As New Thread(AddressOf Run) With {.IsBackground = True}
                t.Start()
            End Sub

            Private Sub Run()
                Try
                    Do While Not _closed
                        Dim from As New IPEndPoint(IPAddress.Any, 0)
                        Dim data As Byte()
                        Try
                            data = _sock.Receive(from)
                        Catch ex As SocketException
                            Continue Do
                        End Try
                        If from.Equals(Unit) Then
                            If _program IsNot Nothing Then _sock.Send(data, data.Length, _program)
                        Else
                            _program = from
                            _sock.Send(data, data.Length, Unit)
                        End If
                    Loop
                Catch ex As ObjectDisposedException
                End Try
                Active = False
            End Sub

            Friend Sub Close()
                _closed = True
                _sock.Close()
            End Sub
        End Class

#End Region

#Region "Discovery"

        ''' <summary>Asks the units of the core's network, every second, until StopDiscoverDevices: all of them,
        ''' the one at startIp, or those from startIp to endIp.</summary>
        Public Sub StartDiscoverDevices(Optional startIp As String = Nothing, Optional endIp As String = Nothing)
            StopDiscoverDevices()
            Dim targets As List(Of String)
            SyncLock _sync
                If Not Connected Then Return
                targets = _units.Where(Function(u) InRange(u, startIp, endIp)).ToList()
            End SyncLock
            Dim sock As New UdpClient(New IPEndPoint(IPAddress.Any, 0))
            sock.Client.ReceiveTimeout = 200
            _discovery = sock
            Dim t As New Thread(Sub() DiscoverLoop(sock, targets)) With {.IsBackground = True}
            t.Start()
        End Sub

        Public Sub StopDiscoverDevices()
            Interlocked.Exchange(_discovery, Nothing)?.Close()
        End Sub

        Private Sub DiscoverLoop(sock As UdpClient, targets As List(Of String))
            Dim request = Frame(CMD_GET_DISCOVER, UDP_GET, {1})
            Dim nextRequest = Date.MinValue
            Try
                Do While _discovery Is sock
                    If Date.UtcNow >= nextRequest Then
                        For Each ip In targets
                            sock.Send(request, request.Length, New IPEndPoint(IPAddress.Parse(ip), UNIT_PORT))
                        Next
                        nextRequest = Date.UtcNow.AddSeconds(1)
                    End If
                    Dim from As New IPEndPoint(IPAddress.Any, 0)
                    Dim reply As Byte()
                    Try
                        reply = sock.Receive(from)
                    Catch ex As SocketException
                        Continue Do
                    End Try
                    For Each dd In ParseDiscoverReply(sock, reply, from)
                        RaiseEvent DeviceDiscovered(Me, dd)
                    Next
                Loop
            Catch ex As ObjectDisposedException
            End Try
        End Sub

        ''' <summary>
        ''' Reads a reply as clsDiscover does: from offset 8 the model, the 36-byte key, the MAC, serial,
        ''' an unused field, firmware version, location and description, then the records of the bus
        ''' devices (address, type code, priority, firmware). A unit with the null key is given a new
        ''' key (SET_KEY) and is reported at its next reply.
        ''' </summary>
        Private Shared Function ParseDiscoverReply(sock As UdpClient, r As Byte(), from As IPEndPoint) As List(Of Core.DiscoveredPlusDevice)
            Dim found As New List(Of Core.DiscoveredPlusDevice)
            If r.Length <= 8 OrElse r(2) * 256 + r(3) <> CMD_GET_DISCOVER Then Return found
            Try
                Dim i = 8
                Dim unit As New Core.DiscoveredPlusDevice With {.Ip = from.Address.ToString()}
                unit.Model = Field(r, i)
                unit.Key = Encoding.ASCII.GetString(r, i, 36)
                i += 37
                unit.Mac = String.Join(":", r.Skip(i).Take(6).Select(Function(b) b.ToString("X2")))
                i += 7
                unit.Serial = Field(r, i)
                Field(r, i)
                unit.Versionfw = Field(r, i)
                unit.Location = Field(r, i)
                unit.Description = Field(r, i)
                If unit.Key = NULL_KEY Then
                    Dim setKey = Frame(CMD_SET_KEY, UDP_SET, Encoding.ASCII.GetBytes(Guid.NewGuid().ToString()))
                    sock.Send(setKey, setKey.Length, from)
                    Return found
                End If
                found.Add(unit)
                Do While r.Length - i >= 10
                    Dim dev As New Core.DiscoveredPlusDevice With {.Isacsi = True, .Ip = unit.Ip, .Mac = unit.Mac, .Acsidir = r(i),
                                                                  .Type = BusType(r(i + 1)), .Acsiprio = r(i + 2), .Key = unit.Key & "-" & r(i)}
                    i += 3
                    dev.Versionfw = Field(r, i)
                    found.Add(dev)
                Loop
            Catch ex As IndexOutOfRangeException
            Catch ex As ArgumentException
            End Try
            Return found
        End Function

        Private Shared Function BusType(code As Byte) As String
            Dim types = {"", "mpsmic", "vapmic", "neomaster", "one", "nexoacsi", "vapdemic", "mpsmicplus"}
            Return If(code < types.Length, types(code), String.Empty)
        End Function

        ''' <summary>Zero-terminated text at i; i moves past the terminator.</summary>
        Private Shared Function Field(r As Byte(), ByRef i As Integer) As String
            Dim start = i
            Do While r(i) <> 0
                i += 1
            Loop
            i += 1
            Return Encoding.ASCII.GetString(r, start, i - 1 - start)
        End Function

        Private Shared Function InRange(ip As String, startIp As String, endIp As String) As Boolean
            If String.IsNullOrEmpty(startIp) Then Return True
            If String.IsNullOrEmpty(endIp) Then Return ip = startIp
            Dim n = Function(a As String) BitConverter.ToUInt32(IPAddress.Parse(a).GetAddressBytes().Reverse().ToArray(), 0)
            Return n(ip) >= n(startIp) AndAlso n(ip) <= n(endIp)
        End Function

#End Region

#Region "Unit commands"

        Public Sub DiscoverDeviceIdentify(mac As String, ip As String)
            SendToUnit(ip, Frame(CMD_IDENTIFY, UDP_SET, MacBytes(mac)))
        End Sub

        Public Sub DiscoverDeviceChangeIp(mac As String, ip As String, newIp As String)
            SendToUnit(ip, Frame(CMD_SET_IP, UDP_SET, MacBytes(mac).Concat(IPAddress.Parse(newIp).GetAddressBytes()).ToArray()))
            ' The unit is found at its new address from now on.
            SyncLock _sync
                Dim index = _units.IndexOf(ip)
                If index >= 0 Then _units(index) = newIp
            End SyncLock
        End Sub

        Public Sub DiscoverDeviceFactoryReset(mac As String, ip As String)
            SendToUnit(ip, Frame(CMD_FACTORY_RESET, UDP_SET, MacBytes(mac)))
        End Sub

        Private Shared Sub SendToUnit(ip As String, frame As Byte())
            Using sock As New UdpClient()
                sock.Send(frame, frame.Length, New IPEndPoint(IPAddress.Parse(ip), UNIT_PORT))
            End Using
        End Sub

        Private Shared Function MacBytes(mac As String) As Byte()
            Return mac.Split({":"c, "-"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(h) Convert.ToByte(h, 16)).ToArray()
        End Function

        ''' <summary>A request frame as clsDiscover builds it: length and command big-endian, RW, checksum, data.</summary>
        Private Shared Function Frame(command As Integer, rw As Byte, data As Byte()) As Byte()
            Dim f(5 + data.Length) As Byte
            f(0) = CByte(data.Length >> 8)
            f(1) = CByte(data.Length And &HFF)
            f(2) = CByte(command >> 8)
            f(3) = CByte(command And &HFF)
            f(4) = rw
            data.CopyTo(f, 6)
            f(5) = CByte(f.Where(Function(b, k) k <> 5).Sum(Function(b) CInt(b)) Mod 256)
            Return f
        End Function

#End Region

    End Class

End Namespace

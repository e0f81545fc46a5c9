' Runs a UDP discovery channel over one IPv4 interface. StartDiscoverer creates a datagram socket
' bound to the local address and picks a target on port 60000, either the limited broadcast
' address or a given remote host. It then starts a background thread running Listener. Listener
' drops datagrams sent from the local address or the gateway, publishes the rest in a shared
' buffer and raises evDataArrival with the byte count, and handlers read that data through
' GetData, which resets the stored size. StopDiscoverer or Dispose closes the socket, and the
' listener loop ends once Started is false or the object is disposed.
Option Explicit

Public Class clsDiscoverer
    Implements IDisposable

    'UDP vars
    Private Const MAX_BUFFER_SIZE As UShort = 1500
    ''' <summary>
    ''' Upper bound 1500 gives 1501 bytes. Listener assigns its own receive array to this field, so
    ''' after the first accepted datagram both names refer to the same array.
    ''' </summary>
    Private BufferUDP(MAX_BUFFER_SIZE) As Byte
    ''' <summary>
    ''' Length of the last accepted datagram: set by Listener, read and reset to zero by GetData, so
    ''' a second GetData before new data yields an empty string or copies nothing.
    ''' </summary>
    Private BufferUdpReceivedSize As Integer = 0
    Private SckUDP As System.Net.Sockets.Socket
    Private sckMeldarelUDP As MELDAREL.Tools.UDP
    Private sckMeldarelUDPbroadcast As MELDAREL.Tools.UDPBroadcast
    Private Receiver As System.Threading.Thread
    ''' <summary>
    ''' Initial values only; StartDiscoverer replaces LocalPoint with the local address on port 0
    ''' and EndPoint with a port-60000 target.
    ''' </summary>
    Private LocalPoint As New System.Net.IPEndPoint(System.Net.IPAddress.Any, 60003)
    Private EndPoint As New System.Net.IPEndPoint(System.Net.IPAddress.Broadcast, 60000)
    'flags
    Private Started As Boolean = False
    Private LocalIp As System.Net.IPAddress
    ''' <summary>
    ''' Optional; when Nothing, isMyGateWay filters nothing.
    ''' </summary>
    Private GateWay As System.Net.IPAddress
    ''' <summary>
    ''' Passed to FlushIpNetTable by pClearARP; it stays 0 until StartDiscoverer first sets it.
    ''' </summary>
    Private InterfaceIndex As Integer
    Private LocalPort As Integer = 60003

    ''' <summary>
    ''' Raised on the listener thread, not the caller's, so handlers must marshal any UI work
    ''' themselves; bytesTotal equals the size GetData will use.
    ''' </summary>
    Public Event evDataArrival(ByVal localIp As String,
                               ByVal remoteIp As String,
                               ByVal bytesTotal As Integer)


    Private disposedValue As Boolean

    ''' <summary>
    ''' Windows IP Helper call that deletes the ARP cache entries of one interface index and returns
    ''' a Win32 error code, which pClearARP ignores.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Iphlpapi.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Private Shared Function FlushIpNetTable(ByVal dwIfIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' Closing the socket makes a blocking ReceiveFrom in Listener fail, so its Finally runs and
    ''' sees disposedValue set here; the thread is not joined, only a 5 ms pause is given.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                'close sockets
                If SckUDP IsNot Nothing Then
                    If SckUDP.Connected Then SckUDP.Shutdown(Net.Sockets.SocketShutdown.Both)
                    SckUDP.Close()
                    SckUDP = Nothing
                End If

                If sckMeldarelUDP IsNot Nothing Then
                    sckMeldarelUDP.Close()
                    sckMeldarelUDP = Nothing
                End If

                'close thread
                If Not Receiver Is Nothing Then System.Threading.Thread.Sleep(5)
                Receiver = Nothing

            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing True releases the sockets; SuppressFinalize then tells the GC no finalizer work
        ' remains.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Sub pClearARP()
        ' Any failure, such as the native library not loading, is swallowed.
        On Error Resume Next
        'cancella la tabella arp
        'Función Win32 FlushIPNetTable para limpiar la tabla ARP:
        FlushIpNetTable(InterfaceIndex)
    End Sub


    ''' <summary>
    ''' Before StartDiscoverer, SckUDP is Nothing and the error is swallowed, so nothing is sent;
    ''' ASCII encoding turns each non-ASCII character into '?'.
    ''' </summary>
    Public Sub SendData(ByVal Data As String)
        On Error Resume Next
        Dim bEnc As System.Text.ASCIIEncoding
        Dim bData() As Byte

        bEnc = New System.Text.ASCIIEncoding
        bData = bEnc.GetBytes(Data)
        'send UDP data
        SckUDP.SendTo(bData, bData.Length, Net.Sockets.SocketFlags.None, Me.EndPoint)

        bData = Nothing
        bEnc = Nothing
    End Sub


    ''' <summary>
    ''' Same as the overload above but to an explicit endpoint, for example to answer one device
    ''' instead of broadcasting.
    ''' </summary>
    Public Sub SendData(ByVal Data As String, ByVal Endpoint As System.Net.IPEndPoint)
        On Error Resume Next
        Dim bEnc As System.Text.ASCIIEncoding
        Dim bData() As Byte

        bEnc = New System.Text.ASCIIEncoding
        bData = bEnc.GetBytes(Data)
        'send UDP data
        SckUDP.SendTo(bData, bData.Length, Net.Sockets.SocketFlags.None, Endpoint)
        bData = Nothing
        bEnc = Nothing
    End Sub

    ''' <summary>
    ''' A Nothing array is skipped and send errors are ignored.
    ''' </summary>
    Public Sub SendData(ByVal Data() As Byte)
        On Error Resume Next
        If Not Data Is Nothing Then SckUDP.SendTo(Data, Data.Length, Net.Sockets.SocketFlags.None, Me.EndPoint)
    End Sub

    ''' <summary>
    ''' This overload has no error handler, so socket exceptions, or a Nothing SckUDP, reach the
    ''' caller.
    ''' </summary>
    Public Sub SendData(ByVal Data() As Byte, ByVal Endpoint As System.Net.IPEndPoint)
        If Not Data Is Nothing Then SckUDP.SendTo(Data, Data.Length, Net.Sockets.SocketFlags.None, Endpoint)
    End Sub

    ''' <summary>
    ''' Call once per evDataArrival, from its handler, before the next datagram replaces the size.
    ''' </summary>
    Public Sub GetData(ByRef Data As String)
        Data = System.Text.Encoding.ASCII.GetString(BufferUDP, 0, BufferUdpReceivedSize)
        BufferUdpReceivedSize = 0
    End Sub

    ''' <summary>
    ''' Data must already be allocated with at least the evDataArrival byte count, or BlockCopy
    ''' throws; only that many bytes are written.
    ''' </summary>
    Public Sub GetData(ByRef Data() As Byte)
        System.Buffer.BlockCopy(BufferUDP, 0, Data, 0, BufferUdpReceivedSize)
        BufferUdpReceivedSize = 0
    End Sub

    ' you must start as soon as possible 
    Public Function StartDiscoverer(ByVal iFaceIndex As Integer, ByVal lp As Net.IPAddress, ByVal nm As Net.IPAddress, Optional ByVal rp As Net.IPAddress = Nothing, Optional ByVal gw As System.Net.IPAddress = Nothing) As Boolean
        ' Socket and listener are each created only if absent, so a call after a partial start
        ' reuses what survived; any exception tears both down and returns False.
        Try
            If Me.Started Then
                Return True
            Else
                If Me.SckUDP Is Nothing Then
                    InterfaceIndex = iFaceIndex
                    LocalIp = lp
                    GateWay = gw

                    Me.SckUDP = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Dgram, System.Net.Sockets.ProtocolType.Udp)

                    If rp Is Nothing Then
                        Me.foCalculateBroadCastAddress(lp, nm)
                        EndPoint = New Net.IPEndPoint(System.Net.IPAddress.Broadcast, 60000)
                        Me.SckUDP.SetSocketOption(Net.Sockets.SocketOptionLevel.Socket, Net.Sockets.SocketOptionName.Broadcast, True)
                    Else
                        EndPoint = New Net.IPEndPoint(rp, 60000)
                    End If
                    ' Port 0 lets the system choose a free port; replies from peers return to it
                    ' and are read by Listener on this same socket.
                    LocalPoint = New Net.IPEndPoint(lp, 0)
                    Me.SckUDP.Bind(LocalPoint)
                End If
                If Me.Receiver Is Nothing Then
                    Receiver = New System.Threading.Thread(AddressOf Me.Listener)
                    ' The listener thread takes its culture from mdlMain.Language, so formatting
                    ' done inside evDataArrival handlers follows it.
                    Receiver.CurrentCulture = New System.Globalization.CultureInfo(mdlMain.Language)
                    Receiver.CurrentUICulture = New System.Globalization.CultureInfo(mdlMain.Language)
                    Receiver.Start()
                End If
                Me.Started = True 'set true even in recover condition
            End If

        Catch ex As Exception
            'catch fast thread aborts
            If Receiver IsNot Nothing Then System.Threading.Thread.Sleep(5)
            If Me.SckUDP IsNot Nothing Then
                If Me.SckUDP.Connected Then Me.SckUDP.Shutdown(Net.Sockets.SocketShutdown.Both)
                Me.SckUDP.Close()
                Me.SckUDP = Nothing
            End If
            Me.Receiver = Nothing
            Me.Started = False
        End Try
        Return Me.Started
    End Function

    'you must stop last
    Public Sub StopDiscoverer()
        ' Closing the socket ends a pending ReceiveFrom, and Listener exits in its Finally on
        ' seeing Started False; calling while stopped does nothing.
        If Me.Started Then
            If Not Me.Receiver Is Nothing Then System.Threading.Thread.Sleep(5)
            If Me.SckUDP IsNot Nothing Then
                If Me.SckUDP.Connected Then Me.SckUDP.Shutdown(Net.Sockets.SocketShutdown.Both)
                Me.SckUDP.Close()
                Me.SckUDP = Nothing
            End If
            Me.Receiver = Nothing
            Me.Started = False
        End If
    End Sub


    Public Function fbDiscovererIsStarted() As Boolean
        Return Me.Started
    End Function


    Private Sub Listener()
        Dim RcvBuffSize As Integer
        'copy arrived data from main receiver buffer to public buffer
        Dim Buffer(MAX_BUFFER_SIZE) As Byte
        Dim Point As System.Net.EndPoint
        Dim exitFlag As Boolean = False

        ' Gives ReceiveFrom an IPv4 EndPoint of the right type; ReceiveFrom overwrites it with the
        ' sender's address.
        Point = LocalPoint


        Do Until exitFlag
            Try
                ' The pause also keeps the loop from spinning while SckUDP is Nothing.
                System.Threading.Thread.Sleep(5)
                If Not Me.SckUDP Is Nothing Then
                    ' Blocks until a datagram arrives; one larger than the buffer raises
                    ' SocketException and is dropped by the handler below.
                    RcvBuffSize = Me.SckUDP.ReceiveFrom(Buffer, Buffer.Length, Net.Sockets.SocketFlags.None, Point)
                    'if data present
                    If RcvBuffSize > 0 Then
                        If Not Me.isMyIP(CType(Point, System.Net.IPEndPoint).Address.ToString) AndAlso Not Me.isMyGateWay(CType(Point, System.Net.IPEndPoint).Address.ToString) Then
                            BufferUdpReceivedSize = RcvBuffSize
                            ' Size and array are set before the event so handlers read the new
                            ' datagram; the next receive writes into this same array.
                            BufferUDP = Buffer
                            'populate events
                            RaiseEvent evDataArrival(Me.LocalIp.ToString, CType(Point, System.Net.IPEndPoint).Address.ToString, BufferUdpReceivedSize)
                        End If
                    End If
                End If
            Catch ex As System.Net.Sockets.SocketException
                System.Threading.Thread.Sleep(1)
                'skip
            Catch ex As System.Threading.ThreadAbortException
                exitFlag = True 'recevei a close msg
            Catch ex As Exception
                'skip
            Finally
                ' Checked after every iteration, including after errors, so closing the socket and
                ' clearing Started is what ends the thread.
                If Me.disposedValue Or Not Me.Started Then exitFlag = True
            End Try
        Loop
    End Sub



    Private Function isMyIP(ByVal ip As String) As Boolean
        Dim isMy As Boolean = False
        ' Compares string forms, so the sender must match LocalIp exactly as ToString formats it.
        If ip = Me.LocalIp.ToString Then
            isMy = True
        End If
        Return isMy
    End Function

    Private Function isMyGateWay(ByVal ip As String) As Boolean
        Dim isMy As Boolean = False
        If Me.GateWay Is Nothing Then
            Return isMy
        End If
        If ip = Me.GateWay.ToString Then
            isMy = True
        End If
        Return isMy
    End Function

    'increments ip
    Private Function foGetNextIP(ByVal ip As System.Net.IPAddress) As System.Net.IPAddress
        Dim bIp() As Byte
        Dim b As Byte

        bIp = ip.GetAddressBytes
        b = bIp(3)
        If b < 254 Then
            bIp(3) += 1
        Else
            bIp(3) = 1
            b = bIp(2)
            If b < 255 Then
                bIp(2) += 1
            Else
                bIp(2) = 0
                b = bIp(1)
                If b < 255 Then
                    bIp(1) += 1
                Else
                    bIp(1) = 0
                    b = bIp(0)
                    If b < 240 Then
                        bIp(0) += 1
                    Else
                        bIp(0) = 0
                    End If
                End If
            End If
        End If
        Return New System.Net.IPAddress(bIp)
    End Function

    Private Function fiAddressCompare(ByVal ip1 As System.Net.IPAddress, ByVal ip2 As System.Net.IPAddress) As Integer

        Dim iReturn As Integer = 0
        Dim bIp1() As Byte
        Dim bIp2() As Byte
        Dim c As Integer

        If ip1 Is Nothing Or ip2 Is Nothing Then Return -1

        bIp1 = ip1.GetAddressBytes
        bIp2 = ip2.GetAddressBytes

        For c = 0 To 3
            If bIp1(c) > bIp2(c) Then
                iReturn = 1
                Exit For
            ElseIf bIp1(c) < bIp2(c) Then
                iReturn = 2
                Exit For
            End If
        Next

        Return iReturn
    End Function

    Public Sub pCatchEx(ByVal e As Exception)
        ' Throw e rethrows on the calling thread and restarts the exception's stack trace at this
        ' method.
        Throw e
    End Sub

    'at the moment only ipv4
    Private Function foCalculateBroadCastAddress(ByVal ip As System.Net.IPAddress, ByVal nm As System.Net.IPAddress) As System.Net.IPAddress
        Dim arrAddress() As String
        Dim arrMask() As String
        Dim i As Integer
        Dim byte_Broadcast As Integer
        Dim byte_Mask As Integer
        Dim arrBC As ArrayList

        ' An IPv6 address has no dots and fails to parse.
        arrAddress = ip.ToString.Split(".")
        arrMask = nm.ToString.Split(".")
        arrBC = New ArrayList

        For i = 0 To 3
            byte_Broadcast = Int32.Parse(arrAddress(i))
            byte_Mask = Int32.Parse(arrMask(i))
            ' Xor 255 inverts the mask octet within 0 to 255, so every host bit becomes 1.
            byte_Broadcast = byte_Broadcast Or (byte_Mask Xor 255)

            arrBC.Add(byte_Broadcast.ToString)
        Next
        ' Each ArrayList item was added as a string, so + concatenates them into dotted form.
        Return Net.IPAddress.Parse(arrBC(0) + "." + arrBC(1) + "." + arrBC(2) + "." + arrBC(3))
    End Function


End Class

Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports System.Threading

Public Class UDPBroadcast

    Private Const MaxBufferSize As UInt16 = 1500
    ''' <summary>
    ''' Holds 1501 bytes, indices 0 to 1500. Each datagram replaces it with a clone of the
    ''' listener's buffer, so unread data from an earlier datagram is lost.
    ''' </summary>
    Private BufferUDP(MaxBufferSize) As Byte
    Private sckUDP As Socket
    Private t As Thread
    Private LocalPoint As New IPEndPoint(IPAddress.Any, 0)
    ''' <summary>
    ''' Sends go to the limited broadcast address. The port stays 0 until Bind sets it.
    ''' </summary>
    Private EndPoint As New IPEndPoint(IPAddress.Broadcast, 0)
    Private Fin As Boolean = False
    ''' <summary>
    ''' Number of valid bytes in BufferUDP. GetData resets it to 0.
    ''' </summary>
    Private tamBufferUDP As UInt16 = 0

    ''' <summary>
    ''' IP is the sender's endpoint as text from IPEndPoint.ToString, so it carries the port too.
    ''' </summary>
    Public Event DataArrival(ByVal IP As String, ByVal bytesTotal As UInt16)

    Public Sub New()
        On Error Resume Next
        sckUDP = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
    End Sub

    Public Sub SendData(ByVal Data As String)
        On Error Resume Next
        Dim ascii As New ASCIIEncoding()
        Dim bytes() As Byte = ascii.GetBytes(Data)
        ' ASCIIEncoding turns each character outside the ASCII range into a question mark before
        ' sending.
        sckUDP.SendTo(bytes, bytes.Length, SocketFlags.None, EndPoint)
        bytes = Nothing
        ascii = Nothing
    End Sub

    Public Sub SendData(ByVal Data() As Byte)
        On Error Resume Next
        If Not Data Is Nothing Then
            sckUDP.SendTo(Data, Data.Length, SocketFlags.None, EndPoint)
        End If
    End Sub

    Public Sub GetData(ByRef Data As String)
        On Error Resume Next
        Data = Encoding.ASCII.GetString(BufferUDP, 0, tamBufferUDP)
        tamBufferUDP = 0
    End Sub

    Public Sub GetData(ByRef Data() As Byte)
        On Error Resume Next
        ' With 20 bytes pending, a 10-byte array is replaced by a new 20-byte one, while a 64-byte
        ' array is kept and only its first 20 bytes change. A Nothing array with 0 pending becomes
        ' an empty array.
        If Data Is Nothing OrElse Data.Length < tamBufferUDP Then ReDim Data(tamBufferUDP - 1)
        Buffer.BlockCopy(BufferUDP, 0, Data, 0, tamBufferUDP)
        tamBufferUDP = 0
    End Sub

    Public Sub Bind(ByVal Port As Integer)
        On Error Resume Next
        LocalPoint.Port = Port
        ' Broadcasts go out on the same port that this endpoint listens on.
        EndPoint.Port = Port
        sckUDP.Bind(LocalPoint)
        ' Without the Broadcast option, sending to the broadcast address fails.
        sckUDP.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)
        ' Later Bind calls reuse the running listener, which always reads through the current
        ' sckUDP.
        If t Is Nothing Then
            t = New Thread(AddressOf listener)
            t.Start()
        End If

    End Sub

    Public Sub Restart()
        On Error Resume Next
        sckUDP.Shutdown(SocketShutdown.Both)
        sckUDP.Close()
        sckUDP = Nothing
        sckUDP = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        ' Binds to EndPoint.Port, which still holds the Bind port, whereas LocalPoint may by now
        ' hold a sender's endpoint.
        sckUDP.Bind(New IPEndPoint(IPAddress.Any, EndPoint.Port))
        ' The option is set per socket, so the new socket needs it again.
        sckUDP.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)
    End Sub

    Public Sub Close()
        On Error Resume Next
        ' Aborting the listener ends its loop through the ThreadAbortException handler.
        t.Abort()
        Thread.Sleep(5)
        sckUDP.Shutdown(SocketShutdown.Both)
        sckUDP.Close()
        sckUDP = Nothing
        LocalPoint = Nothing
        EndPoint = Nothing
        t = Nothing
    End Sub

    Private Sub listener()
        Dim tamBuffer As Integer
        Dim buffer(MaxBufferSize) As Byte
        Static finalizar As Boolean = False
        While Not finalizar
            Try
                ' Pauses 5 ms between receive attempts.
                Thread.Sleep(5)
                If sckUDP IsNot Nothing Then
                    ' LocalPoint is overwritten with the sender's address and port. After the
                    ' first datagram it no longer holds the bound local endpoint.
                    tamBuffer = sckUDP.ReceiveFrom(buffer, buffer.Length, 0, LocalPoint)

                    If tamBuffer > 0 Then
                        ' Datagrams from any address of this host are dropped, so the endpoint
                        ' ignores its own broadcasts.
                        If Not isMyIP(LocalPoint.Address.ToString) Then

                            tamBufferUDP = tamBuffer
                            BufferUDP = CType(buffer.Clone(), Byte())
                            RaiseEvent DataArrival(LocalPoint.ToString, tamBufferUDP)
                        End If


                    End If
                End If

            Catch ex As SocketException
                ' Waits 100 ms after a socket error, such as while Restart swaps sockets, before
                ' trying again.
                Thread.Sleep(100)
            Catch ex As ThreadAbortException
                finalizar = True
            Catch ex As Exception
            End Try

        End While
    End Sub


    Private Function isMyIP(ByVal ip As String) As Boolean

        Dim i As Integer
        ' The host's addresses are looked up again for each datagram received.
        Dim hostAddresses() As IPAddress = Dns.GetHostEntry(Dns.GetHostName).AddressList
        Dim found As Boolean = False
        For i = 0 To hostAddresses.Length - 1

            ' Compares text forms, so an address matches only when its text is exactly equal. IPv6
            ' entries in the list never equal an IPv4 sender's text.
            If hostAddresses(i).ToString = ip Then

                found = True
                Exit For
            End If
        Next
        Return found
    End Function
End Class

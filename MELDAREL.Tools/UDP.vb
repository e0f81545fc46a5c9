' Wraps a UDP socket that receives datagrams on a background thread and sends directly from the
' calling thread. Bind attaches the socket to LocalPort and starts the single listener thread.
' Each datagram is copied to BufferUDP before DataArrival is raised, and the sender's address
' overwrites EndPoint. As a result, SendData replies to the most recent sender unless RemoteHost
' and RemotePort are set again. Restart swaps in a new socket under the same running listener, and
' Close aborts that listener.
Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports System.Threading

Public Class UDP

    Private Const MaxBufferSize As UInt16 = 1500
    ''' <summary>
    ''' Holds a copy of the last datagram in 1501 bytes, of which the first tamBufferUDP count.
    ''' </summary>
    Private BufferUDP(MaxBufferSize) As Byte
    Private sckUDP As Socket
    Private t As Thread
    ''' <summary>
    ''' Starts as Any:0 and is replaced with the sender's address on every receive.
    ''' </summary>
    Private EndPoint As New IPEndPoint(IPAddress.Any, 0)
    Private LocalPoint As New IPEndPoint(IPAddress.Any, 0)
    Private Fin As Boolean = False
    Private tamBufferUDP As UInt16 = 0

    Public Event DataArrival(ByVal bytesTotal As UInt16)

    Public Property LocalPort() As Integer
        Get
            On Error Resume Next
            Return LocalPoint.Port
        End Get
        Set(ByVal value As Integer)
            On Error Resume Next
            LocalPoint.Port = value
        End Set
    End Property

    Public Property RemoteHost() As String
        Get
            On Error Resume Next
            Return EndPoint.Address.ToString
        End Get
        Set(ByVal value As String)
            On Error Resume Next
            EndPoint.Address = IPAddress.Parse(Trim(value))
        End Set
    End Property

    Public Property RemotePort() As Integer
        Get
            On Error Resume Next
            Return EndPoint.Port
        End Get
        Set(ByVal value As Integer)
            On Error Resume Next
            EndPoint.Port = value
        End Set
    End Property

    Public Sub New()
        On Error Resume Next
        sckUDP = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
    End Sub

    Public Sub SendData(ByVal Data As String)
        On Error Resume Next
        Dim ascii As New ASCIIEncoding()
        Dim bytes() As Byte = ascii.GetBytes(Data)
        ' Sends at once, with no queue or duplicate check, unlike TCPAsinc2.
        sckUDP.SendTo(bytes, bytes.Length, SocketFlags.None, EndPoint)
        bytes = Nothing
        ascii = Nothing
    End Sub

    Public Sub SendData(ByVal Data() As Byte)
        On Error Resume Next
        If Not Data Is Nothing And Not EndPoint Is Nothing Then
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
        If Data Is Nothing OrElse Data.Length < tamBufferUDP Then ReDim Data(tamBufferUDP - 1)
        Buffer.BlockCopy(BufferUDP, 0, Data, 0, tamBufferUDP)
        tamBufferUDP = 0
    End Sub

    ''' <summary>
    ''' LocalPort must be set first; the listener thread is started only on the first call.
    ''' </summary>
    Public Sub Bind()
        On Error Resume Next
        sckUDP.Bind(LocalPoint)
        If t Is Nothing Then
            t = New Thread(AddressOf listener)
            t.Start()
        End If
    End Sub


    ''' <summary>
    ''' Rebinds to the same LocalPoint. The running listener reads sckUDP again on each pass, so it
    ''' picks up the new socket.
    ''' </summary>
    Public Sub Restart()
        On Error Resume Next
        sckUDP.Shutdown(SocketShutdown.Both)
        sckUDP.Close()
        sckUDP = Nothing
        sckUDP = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        sckUDP.Bind(LocalPoint)

    End Sub

    Public Sub Close()
        On Error Resume Next
        If t IsNot Nothing Then
            ' The abort raises ThreadAbortException in the listener, and the 5 ms pause gives it
            ' time to run before the socket is closed.
            t.Abort()
            Thread.Sleep(5)
        End If
        If sckUDP IsNot Nothing Then
            sckUDP.Shutdown(SocketShutdown.Both)
            sckUDP.Close()
            sckUDP = Nothing
        End If
        EndPoint = Nothing
        LocalPoint = Nothing
        t = Nothing
    End Sub

    Private Sub listener()
        Dim tamBuffer As Integer
        Dim buffer(MaxBufferSize) As Byte
        Static finalizar As Boolean = False
        While Not finalizar
            Try
                Thread.Sleep(5)
                If sckUDP IsNot Nothing Then
                    ' Blocks until a datagram arrives; one longer than the 1501-byte buffer raises
                    ' SocketException.
                    tamBuffer = sckUDP.ReceiveFrom(buffer, EndPoint)
                    If tamBuffer > 0 Then
                        tamBufferUDP = tamBuffer
                        BufferUDP = CType(buffer.Clone(), Byte())
                        RaiseEvent DataArrival(tamBufferUDP)
                    End If
                End If

            Catch ex As SocketException
                ' After any socket error the loop waits 100 ms before the next receive.
                Thread.Sleep(100)
            Catch ex As ThreadAbortException
                ' Ends the loop; the runtime raises the abort again at the end of this handler in
                ' any case.
                finalizar = True
            Catch ex As Exception
            End Try

        End While
    End Sub

End Class

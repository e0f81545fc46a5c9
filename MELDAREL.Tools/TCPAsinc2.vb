' Wraps a TCP client socket so that sending and receiving run on background threads, and
' suppresses every error with On Error Resume Next. Set RemoteHost and RemotePort, optionally
' LocalPort and Bind, then call Connect. When the connect attempt ends, callBack starts one
' receive thread and one send thread and creates a one-second timer. SendData only queues bytes in
' comandos under comandosLock, and the sender thread sends them oldest first. The listener stores
' each received block in BufferTCP and raises DataArrival; GetData reads that block and resets its
' count. Disconnected comes from the timer one second after the connection is found lost.
Imports System.Net.Sockets
Imports System.Net
Imports System.Text
Imports System.Threading
Imports System.Timers


Public Class TCPAsinc2

    Implements IDisposable
    ''' <summary>
    ''' The arrays below use this as their upper bound, so each holds 1501 bytes (indices 0 to
    ''' 1500).
    ''' </summary>
    Private Const MaxBufferSize As UInt16 = 1500
    ''' <summary>
    ''' Holds a copy of the last block received, of which only the first tamBufferTCP bytes count; a
    ''' new arrival replaces it even if nothing has read it yet.
    ''' </summary>
    Private BufferTCP(MaxBufferSize) As Byte
    Private sckTCP As Socket
    Private tReceive As Thread
    Private tTransmit As Thread
    Private EndPoint As New IPEndPoint(IPAddress.Any, 0)
    Private LocalPoint As New IPEndPoint(IPAddress.Any, 0)
    Private Fin As Boolean = False
    Private tamBufferTCP As UInt16 = 0
    Private tmrDisconnect As Timers.Timer
    ''' <summary>
    ''' Outgoing commands in the order they were added, each keyed by BitConverter.ToString of its
    ''' bytes; the SendData overloads and the sender thread use it only while holding comandosLock.
    ''' </summary>
    Private comandos As New Collection
    Private ReadOnly comandosLock As New Object

    Public Event DataArrival(ByVal bytesTotal As UInt16)
    Public Event Disconnected()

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

    ''' <summary>
    ''' If sckTCP is Nothing, the error is skipped and the getter yields the default False.
    ''' </summary>
    Public ReadOnly Property Connected() As Boolean
        Get
            On Error Resume Next
            Return sckTCP.Connected
        End Get
    End Property


    ''' <summary>
    ''' timeOut is the receive timeout in milliseconds that the listener's ReceiveFrom will use; 0
    ''' means no limit.
    ''' </summary>
    Public Sub New(ByVal timeOut As Integer)
        On Error Resume Next
        sckTCP = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        sckTCP.ReceiveTimeout = timeOut
    End Sub

    Public Sub SendData(ByVal Data As String)
        On Error Resume Next
        ' ASCII maps any character above 127 to '?'. For example, "AB" becomes bytes 41 42, which
        ' gives the key "41-42".
        Dim ascii As New ASCIIEncoding()
        Dim bytes() As Byte = ascii.GetBytes(Data)
        ' The queue is keyed by the hex text of the command bytes, so a command identical to one
        ' still waiting is dropped rather than queued twice.
        Monitor.Enter(comandosLock)
        If Not comandos.Contains(BitConverter.ToString(bytes)) Then
            comandos.Add(bytes, BitConverter.ToString(bytes))
        End If
        Monitor.Exit(comandosLock)
        bytes = Nothing
        ascii = Nothing
    End Sub

    Public Sub SendData(ByVal Data() As Byte)
        On Error Resume Next
        If Not Data Is Nothing Then
            Monitor.Enter(comandosLock)
            If Not comandos.Contains(BitConverter.ToString(Data)) Then
                comandos.Add(Data, BitConverter.ToString(Data))
            End If
            Monitor.Exit(comandosLock)

        End If

    End Sub

    Public Sub GetData(ByRef Data As String)
        On Error Resume Next
        ' Only the counted bytes are decoded, and the count is then zeroed, so a repeated call
        ' returns "" until a new block arrives.
        Data = Encoding.ASCII.GetString(BufferTCP, 0, tamBufferTCP)
        tamBufferTCP = 0
    End Sub

    ''' <summary>
    ''' A caller array that is long enough is reused, with only its first tamBufferTCP bytes
    ''' overwritten; otherwise it is reallocated to exactly that length, so 120 bytes received into
    ''' a 64-byte array give a new 120-byte array.
    ''' </summary>
    Public Sub GetData(ByRef Data() As Byte)
        On Error Resume Next
        ' The count resets to 0, so a second call copies nothing.
        If Data Is Nothing OrElse Data.Length < tamBufferTCP Then ReDim Data(tamBufferTCP - 1)
        Buffer.BlockCopy(BufferTCP, 0, Data, 0, tamBufferTCP)
        tamBufferTCP = 0
    End Sub

    ''' <summary>
    ''' LocalPort must be set before this, and this must run before Connect, for the socket to use
    ''' that port.
    ''' </summary>
    Public Sub Bind()
        On Error Resume Next
        sckTCP.Bind(LocalPoint)
    End Sub

    Public Sub Connect()
        On Error Resume Next
        ' Returns at once; callBack runs when the attempt ends, whether or not it succeeded.
        sckTCP.BeginConnect(EndPoint, AddressOf callBack, sckTCP)
    End Sub

    Private Sub callBack(ByVal ar As IAsyncResult)
        On Error Resume Next
        ' If the connect failed, EndConnect raises, the error is skipped, and the steps below
        ' still run; the Connected test at the end then starts the timer.
        CType(ar.AsyncState(), Socket).EndConnect(ar)
        ' Each thread is created only once per instance, so a later callback does not start a
        ' second one.
        If tReceive Is Nothing Then
            tReceive = New Thread(AddressOf listener)
            tReceive.Start()
        End If
        If tTransmit Is Nothing Then
            tTransmit = New Thread(AddressOf sender)
            tTransmit.Start()
        End If
        If tmrDisconnect Is Nothing Then
            tmrDisconnect = New Timers.Timer
            tmrDisconnect.Interval = 1000
            AddHandler tmrDisconnect.Elapsed, AddressOf initDisconnect

        End If
        If Not sckTCP.Connected Then tmrDisconnect.Start()
    End Sub

    ''' <summary>
    ''' Stopping the timer first makes Disconnected fire once per Start rather than every second.
    ''' </summary>
    Private Sub initDisconnect()
        On Error Resume Next
        tmrDisconnect.Stop()
        RaiseEvent Disconnected()
    End Sub

    ''' <summary>
    ''' Frees the timer and socket; the worker threads are not stopped directly but leave their
    ''' loops once sckTCP is Nothing or no longer connected.
    ''' </summary>
    Public Sub Close()
        On Error Resume Next
        If tmrDisconnect IsNot Nothing Then
            tmrDisconnect.Stop()
            tmrDisconnect.Close()
            tmrDisconnect.Dispose()
            tmrDisconnect = Nothing
        End If
        If tReceive IsNot Nothing Then tReceive = Nothing
        If tTransmit IsNot Nothing Then tTransmit = Nothing
        If sckTCP IsNot Nothing Then
            sckTCP.Shutdown(SocketShutdown.Both)
            sckTCP.Close()
            sckTCP = Nothing
        End If
        BufferTCP = Nothing
        comandos.Clear()
        comandos = Nothing
        EndPoint = Nothing
        LocalPoint = Nothing
        comandos = Nothing
        Me.Dispose()
        MyBase.Finalize()
    End Sub

    Private Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub listener()
        On Error Resume Next
        Dim tamBuffer As Integer
        Dim buffer(MaxBufferSize) As Byte
        Do
            Thread.Sleep(1)
            If sckTCP Is Nothing Then Exit Do
            If Not sckTCP.Connected Then Exit Do
            ' The preset -1 matters when ReceiveFrom fails, for example on the constructor's
            ' timeout: the skipped error leaves -1, so the loop neither raises DataArrival nor
            ' exits.
            tamBuffer = -1
            ' ReceiveFrom also writes the peer's address back into EndPoint.
            tamBuffer = sckTCP.ReceiveFrom(buffer, EndPoint)
            ' A zero-byte read means the peer closed the connection in an orderly way.
            If tamBuffer = 0 Then Exit Do
            If tamBuffer > 0 Then
                tamBufferTCP = tamBuffer
                ' Cloning gives BufferTCP its own array, so the next receive into buffer leaves
                ' the data waiting for GetData unchanged.
                BufferTCP = CType(buffer.Clone(), Byte())
                RaiseEvent DataArrival(tamBufferTCP)
            End If

        Loop
        buffer = Nothing
        ' Leaving the loop means the socket is gone, no longer connected or closed by the peer.
        ' Disconnected follows after the 1000 ms interval.
        If Not tmrDisconnect Is Nothing Then tmrDisconnect.Start()
    End Sub

    ''' <summary>
    ''' Collection indices start at 1, so Item(1) is always the oldest command. The lock is held
    ''' across SendTo, so SendData callers wait for each send to finish, and the loop runs without
    ''' pausing while connected.
    ''' </summary>
    Private Sub sender()
        On Error Resume Next
        Do
            If sckTCP IsNot Nothing Then
                If Not sckTCP.Connected Then Exit Do
                Monitor.Enter(comandosLock)
                If comandos.Count > 0 Then
                    sckTCP.SendTo(comandos.Item(1), comandos.Item(1).Length, SocketFlags.None, EndPoint)
                    comandos.Remove(1)
                End If
                Monitor.Exit(comandosLock)
            Else
                Exit Do
            End If
        Loop
    End Sub

End Class

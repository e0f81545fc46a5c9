Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' Second discovery of NEO units, polled by clsDiscover. Discover sends the units' discovery command
''' (&amp;H4E2F in NEO240EN framing, the same bytes as clsDiscover.foSendDiscoverCmd) to the broadcast
''' address, or to the address given to ConfigUnicast, and keeps the units that answer until the
''' next call.
''' </summary>
Public Class MELDAREL_Discover
    Implements IDisposable

    Public Structure sMELDAREL_DEVICE
        Dim ip As String
        Dim mac As String
        Dim fwVer As String
        Dim serial As String
        Dim model As String
    End Structure

    ''' <summary>
    ''' Length 1, command &amp;H4E2F, RW 1 (get), checksum (0 + 1 + &amp;H4E + &amp;H2F + 1 + 1) Mod 256, data 1.
    ''' </summary>
    Private Shared ReadOnly DISCOVER_REQUEST As Byte() = {0, 1, &H4E, &H2F, 1, &H80, 1}
    Private Const REPLY_WAIT As Integer = 300   ' ms que se esperan las respuestas
    Private Const MaxBufferSize As UInt16 = 1500

    Private sckUDP As Socket
    Private RemotePort As Integer
    Private UnicastPoint As IPEndPoint
    Private Found As New List(Of sMELDAREL_DEVICE)

    ''' <summary>
    ''' port is the units' discovery port.
    ''' </summary>
    Public Sub New(ByVal port As Integer)
        RemotePort = port
        sckUDP = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        sckUDP.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)
        sckUDP.Bind(New IPEndPoint(IPAddress.Any, 0))
    End Sub

    Public Sub ConfigUnicast(ByVal ip As String, ByVal port As Integer)
        UnicastPoint = New IPEndPoint(IPAddress.Parse(Trim(ip)), port)
    End Sub

    ''' <summary>
    ''' Asks the units and waits for their answers. unicast sends to the ConfigUnicast address
    ''' instead of broadcasting; firstOnly stops waiting at the first unit that answers.
    ''' </summary>
    Public Sub Discover(ByVal unicast As Boolean, ByVal firstOnly As Boolean)
        Dim buffer(MaxBufferSize) As Byte
        Dim target As New IPEndPoint(IPAddress.Broadcast, RemotePort)
        If unicast AndAlso UnicastPoint IsNot Nothing Then target = UnicastPoint

        Dim devices As New List(Of sMELDAREL_DEVICE)
        sckUDP.SendTo(DISCOVER_REQUEST, target)

        Dim deadline As Date = Now.AddMilliseconds(REPLY_WAIT)
        Do
            Dim wait As Integer = CInt((deadline - Now).TotalMilliseconds)
            If wait <= 0 OrElse Not sckUDP.Poll(wait * 1000, SelectMode.SelectRead) Then Exit Do
            Dim sender As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim size As Integer = sckUDP.ReceiveFrom(buffer, sender)
            Dim dev As New sMELDAREL_DEVICE
            If fbParseReply(buffer, size, dev) AndAlso Not devices.Exists(Function(d) d.mac = dev.mac) Then
                dev.ip = CType(sender, IPEndPoint).Address.ToString
                devices.Add(dev)
                If firstOnly Then Exit Do
            End If
        Loop
        Found = devices
    End Sub

    Public Function GetFoundDevices() As sMELDAREL_DEVICE()
        Return Found.ToArray
    End Function

    ''' <summary>
    ''' A reply has an 8-byte header (length, command, RW, checksum over all other bytes, two more
    ''' bytes), then: model, 0, 36-byte key, 0, 6 MAC bytes, 0, serial, 0, a skipped text, 0,
    ''' firmware version, 0, and texts not read here.
    ''' </summary>
    Private Function fbParseReply(ByVal b() As Byte, ByVal size As Integer, ByRef dev As sMELDAREL_DEVICE) As Boolean
        If size < 8 Then Return False
        Dim dLen As Integer = b(0) * 256 + b(1)
        If b(2) <> &H4E OrElse b(3) <> &H2F OrElse size < 8 + dLen Then Return False
        Dim sum As Integer = 0
        For i As Integer = 0 To 7 + dLen
            If i <> 5 Then sum += b(i)
        Next
        If sum Mod 256 <> b(5) Then Return False

        Try
            Dim index As Integer = 8
            dev.model = fsReadText(b, index, 8 + dLen)
            index += 37    ' key y su separador
            Dim mac(5) As String
            For i As Integer = 0 To 5
                mac(i) = b(index + i).ToString("X2")
            Next
            dev.mac = String.Join(":", mac)
            index += 7
            dev.serial = fsReadText(b, index, 8 + dLen)
            fsReadText(b, index, 8 + dLen)
            dev.fwVer = fsReadText(b, index, 8 + dLen)
            Return True
        Catch ex As IndexOutOfRangeException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the text ending in 0 at index and leaves index after that 0.
    ''' </summary>
    Private Function fsReadText(ByVal b() As Byte, ByRef index As Integer, ByVal last As Integer) As String
        Dim start As Integer = index
        Do
            If index >= last Then Throw New IndexOutOfRangeException
            If b(index) = 0 Then Exit Do
            index += 1
        Loop
        index += 1
        Return Encoding.ASCII.GetString(b, start, index - 1 - start)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If sckUDP IsNot Nothing Then sckUDP.Close()
        sckUDP = Nothing
    End Sub

End Class

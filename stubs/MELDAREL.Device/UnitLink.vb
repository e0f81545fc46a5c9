' Stand-in for the device library's link to a unit (see NEO240EN.vb). Its own small protocol over
' UDP to the unit stand-in (stubs/NEOUnit/Device.vb), at the unit's address:60000 or a local relay port:
'   request  "NDEV" op seq(2) data          reply  "NDEV" op seq(2) status data
' ops: HELLO/PING (identity "model code|firmware|serial|mac|name|model name"), NOTE (what was changed, for the
' unit's logs), WRITE/READ (file chunks at an offset), DELETE, EXISTS, FIRMWARE (apply a firmware file),
' TIME (read or set the unit's clock). Files larger than a datagram go in chunks.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace MELDAREL.Device
    Partial Public Class NEO240EN

        Friend Const OP_HELLO As Byte = 1, OP_NOTE As Byte = 2, OP_WRITE As Byte = 3, OP_READ As Byte = 4,
            OP_DELETE As Byte = 5, OP_EXISTS As Byte = 6, OP_FIRMWARE As Byte = 7, OP_TIME As Byte = 8, OP_PING As Byte = 9
        Friend Const ST_OK As Byte = 0, ST_NOFILE As Byte = 1, ST_INVALID As Byte = 2, ST_MISMATCH As Byte = 3, ST_ERROR As Byte = 4, ST_NOREPLY As Byte = 255
        Friend Const CHUNK As Integer = 8000
        Friend Const CONFIG_FILE As String = "neo.cfg"
        Private Shared ReadOnly MAGIC As Byte() = Encoding.ASCII.GetBytes("NDEV")

        Private _link As UdpClient
        Private _linkAddress As Byte()
        Private _linkThread As Thread
        Private ReadOnly _linkLock As New Object
        Private _seq As UShort
        Private _tag As String
        Private _connected As Boolean
        Private _unitModel As Integer
        Private _unitFw As String = String.Empty
        Private _unitSerial As String = String.Empty
        Private _unitMac As String = String.Empty
        Private _unitModelName As String = String.Empty

        ''' <summary>True while the unit answers at its address.</summary>
        Public Property Connected As Boolean
            Get
                Return _connected
            End Get
            Private Set(value As Boolean)
                _connected = value
            End Set
        End Property

        Private Sub pOpenLink(ep As IPEndPoint, tag As String)
            pCloseLink()
            _tag = If(tag, String.Empty)
            _linkAddress = ep.Address.GetAddressBytes()
            Dim u As New UdpClient(ep.AddressFamily)
            u.Client.ReceiveTimeout = 400
            u.Connect(ep)
            _link = u
            _linkThread = New Thread(AddressOf pLinkLoop) With {.IsBackground = True, .Name = "NEO240EN " & ep.ToString}
            _linkThread.Start(u)
        End Sub

        Private Sub pCloseLink()
            Dim u As UdpClient = _link
            _link = Nothing
            Connected = False
            If u IsNot Nothing Then SyncLock _linkLock : u.Close() : End SyncLock
        End Sub

        ''' <summary>Keeps the link: says hello once, then a ping a second; reads the unit's values when needed.</summary>
        Private Sub pLinkLoop(state As Object)
            Dim u As UdpClient = CType(state, UdpClient)
            Do While _link Is u
                Dim id As Byte() = fbRequest(If(Connected, OP_PING, OP_HELLO), Encoding.UTF8.GetBytes(_tag), If(Connected, 2, 1))
                If _link IsNot u Then Exit Do
                If id IsNot Nothing AndAlso id(0) = ST_OK Then
                    Dim p As String() = Encoding.UTF8.GetString(id, 1, id.Length - 1).Split("|"c)
                    _unitModel = CInt(p(0))
                    _unitFw = p(1)
                    _unitSerial = p(2)
                    _unitMac = p(3)
                    _unitModelName = p(5)
                    Connected = True
                    If _online AndAlso Not _onDate AndAlso Not _uploading Then
                        Try
                            pReadOnlineValues()
                        Catch ex As Exception
                            ' A damaged configuration on the unit: left not on date.
                        End Try
                    End If
                ElseIf id Is Nothing Then
                    Connected = False
                    _onDate = False
                End If
                Thread.Sleep(If(Connected, 1000, 300))
            Loop
        End Sub

        ''' <summary>Sends one request and waits for its reply: status byte + data; Nothing when the unit does not answer.</summary>
        Friend Function fbRequest(op As Byte, data As Byte(), Optional attempts As Integer = 3) As Byte()
            Dim u As UdpClient = _link
            If u Is Nothing Then Return Nothing
            SyncLock _linkLock
                _seq = CUShort((_seq + 1) Mod 65536)
                Dim req(MAGIC.Length + 2 + If(data Is Nothing, 0, data.Length)) As Byte
                MAGIC.CopyTo(req, 0)
                req(4) = op
                req(5) = CByte(_seq >> 8)
                req(6) = CByte(_seq And &HFF)
                If data IsNot Nothing Then data.CopyTo(req, 7)
                For attempt As Integer = 1 To attempts
                    Try
                        u.Send(req, req.Length)
                        Dim until As Date = Now.AddMilliseconds(600)
                        Do While Now < until
                            Dim remote As IPEndPoint = Nothing
                            Dim r As Byte() = u.Receive(remote)
                            If r.Length >= 8 AndAlso r(4) = op AndAlso r(5) = req(5) AndAlso r(6) = req(6) Then
                                Dim ans(r.Length - 8) As Byte
                                Array.Copy(r, 7, ans, 0, ans.Length)
                                Return ans
                            End If
                        Loop
                    Catch ex As SocketException
                        ' timeout or refused: try again
                    Catch ex As ObjectDisposedException
                        Return Nothing
                    End Try
                Next
            End SyncLock
            Return Nothing
        End Function

        Private Shared Function fbName(name As String) As Byte()
            Dim n As Byte() = Encoding.UTF8.GetBytes(name)
            Dim b(n.Length) As Byte
            b(0) = CByte(n.Length)
            n.CopyTo(b, 1)
            Return b
        End Function

        ''' <summary>Writes a file on the unit's SD card, chunk by chunk; progress in percent.</summary>
        Friend Function pWriteRemote(name As String, data As Byte(), progress As Action(Of Integer), Optional abortFlag As Func(Of Boolean) = Nothing) As Byte
            Dim nm As Byte() = fbName(name)
            Dim offset As Integer = 0
            Do
                If abortFlag IsNot Nothing AndAlso abortFlag() Then Return ST_ERROR
                Dim n As Integer = Math.Min(CHUNK, data.Length - offset)
                Dim req(8 + nm.Length + n - 1) As Byte
                BitConverter.GetBytes(offset).CopyTo(req, 0)
                BitConverter.GetBytes(data.Length).CopyTo(req, 4)
                nm.CopyTo(req, 8)
                Array.Copy(data, offset, req, 8 + nm.Length, n)
                Dim r As Byte() = fbRequest(OP_WRITE, req)
                If r Is Nothing Then Connected = False : Return ST_NOREPLY
                If r(0) <> ST_OK Then Return r(0)
                offset += n
                If progress IsNot Nothing Then progress(If(data.Length = 0, 100, CInt(100L * offset \ data.Length)))
            Loop While offset < data.Length
            Return ST_OK
        End Function

        ''' <summary>Reads a file of the unit's SD card; Nothing when missing or the unit does not answer (status says which).</summary>
        Friend Function pReadRemote(name As String, progress As Action(Of Integer), Optional ByRef status As Byte = 0, Optional abortFlag As Func(Of Boolean) = Nothing) As Byte()
            Dim nm As Byte() = fbName(name)
            Dim buf As Byte() = Nothing
            Dim offset As Integer = 0
            Do
                If abortFlag IsNot Nothing AndAlso abortFlag() Then status = ST_ERROR : Return Nothing
                Dim req(4 + nm.Length - 1) As Byte
                BitConverter.GetBytes(offset).CopyTo(req, 0)
                nm.CopyTo(req, 4)
                Dim r As Byte() = fbRequest(OP_READ, req)
                If r Is Nothing Then status = ST_NOREPLY : Connected = False : Return Nothing
                status = r(0)
                If status <> ST_OK Then Return Nothing
                Dim total As Integer = BitConverter.ToInt32(r, 1)
                If buf Is Nothing Then buf = New Byte(total - 1) {}
                Dim n As Integer = r.Length - 5
                If n <= 0 AndAlso offset < total Then status = ST_ERROR : Return Nothing
                Array.Copy(r, 5, buf, offset, n)
                offset += n
                If progress IsNot Nothing Then progress(If(total = 0, 100, CInt(100L * offset \ total)))
            Loop While offset < buf.Length
            Return buf
        End Function

        ''' <summary>A request with a file name only (DELETE, EXISTS, FIRMWARE): its status.</summary>
        Friend Function fbFileOp(op As Byte, name As String) As Byte
            Dim r As Byte() = fbRequest(op, fbName(name))
            Return If(r Is Nothing, ST_NOREPLY, r(0))
        End Function

        ''' <summary>Tells the unit what was changed (its logs keep it).</summary>
        Friend Function fbNote(text As String) As Boolean
            Dim r As Byte() = fbRequest(OP_NOTE, Encoding.UTF8.GetBytes(text))
            Return r IsNot Nothing AndAlso r(0) = ST_OK
        End Function
    End Class
End Namespace

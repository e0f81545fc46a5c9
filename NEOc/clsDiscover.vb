' Finds network devices in two ways at once: clsDiscoverer objects, one for each usable local IPv4
' address, send a UDP discovery command, and a timer polls the MELDAREL discovery helper.
' StartDiscover builds the discoverers, sends the first command, starts RequestTimer to resend it
' every second, and starts the MELDAREL poll timer. StopDiscover takes all of these down in
' reverse. Discovery replies are parsed by procesa_Discover_Response. Both paths report units
' through addDiscovered and share Discovered, keyed by MAC, where the MELDAREL poll marks units it
' has seen. Started gates both the MELDAREL timer restarts and the restart done on network address
' changes.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.ComponentModel
Imports System.Text
Imports System.Net.NetworkInformation

Imports LOG
Imports MELDAREL

Partial Public Class clsDiscover
    Implements IDisposable

#Region " CONSTANTES Y TIPOS "

    ''' <summary>
    ''' VB array bounds are inclusive, so BufferUDP, declared with this bound, holds 1501 bytes.
    ''' </summary>
    Private Const MAX_BUFFER_SIZE As UShort = 1500
    ''' <summary>
    ''' Period of the first RequestTimer tick; OnTimedEvent switches the timer to DISCOVER_INTERVAL
    ''' on that first tick.
    ''' </summary>
    Private Const DISCOVER_START_INTERVAL As Integer = 1000
    Private Const DISCOVER_INTERVAL As Integer = 1000
    ''' <summary>
    ''' Written high byte first into frame bytes 2 and 3 by convert_Command_To_NEO240EN_Protocol,
    ''' and read back the same way in procesa_NEO240EN_Command.
    ''' </summary>
    Private Const NEO240EN_COMMAND_GET_DISCOVER As UShort = &H4E2F
    Private Const NEO240EN_COMMAND_SET_KEY As UShort = &H7557
    ''' <summary>
    ''' Values for the direction byte, frame byte 4: discovery requests use UDP_GET and key
    ''' assignment uses UDP_SET.
    ''' </summary>
    Private Const UDP_GET As Integer = 1
    Private Const UDP_SET As Integer = 2
    ''' <summary>
    ''' A reply carrying exactly this key text is not reported; procesa_Discover_Response sends the
    ''' unit a generated key instead.
    ''' </summary>
    Private Const NULL_EQUIPMENT_KEY As String = "00000000-0000-0000-0000-000000000000"
    Private Const cMUTEX_DATA_ARRIVAL_WAIT As Integer = 10
    Private Const cMUTEX_PROCESS_COMMAND_WAIT As Integer = 10

    Enum discoverState
        discovering
        checking
    End Enum


    ''' <summary>
    ''' One discovered unit. mac is its key in Discovered; ldadisc marks units seen by the MELDAREL poll.
    ''' isZALROVIO marks sub-units found in a controller's ZALROVIO records; their key is the controller key
    ''' plus "-" and the ZALROVIO address.
    ''' </summary>
    <Serializable()> Structure sDISCOVERED_DEVICE
        Dim type As String
        Dim model As String
        Dim key As String
        Dim ip As String
        ''' <summary>
        ''' ZALROVIO address byte read from a controller's record; its decimal text is appended to
        ''' the controller key to form the sub-unit key.
        ''' </summary>
        Dim ACSIdir As Byte
        Dim ACSIprio As Byte         ' Prioridad ZALROVIO
        Dim mac As String
        Dim serial As String
        Dim versionFW As String
        Dim location As String
        Dim description As String
        ''' <summary>
        ''' Local time formatted with DateFormat plus " HH:mm:ss" in clsNEOcGUI.currentCulture; it
        ''' stays empty in entries stored in Discovered.
        ''' </summary>
        Dim lastSeen As String
        Dim ldadisc As Boolean
        Dim ACSIversion As Byte
        Dim isZALROVIO As Boolean
    End Structure

    ''' <summary>
    ''' Structure for organising information about a command
    ''' </summary>
    Private Structure sNEO240EN_Protocolo
        ''' <summary>
        ''' Counts only the Data bytes, not the 6-byte header, so a command with one parameter byte
        ''' has Size 1.
        ''' </summary>
        Dim Size As UShort          'Command length
        Dim Command As UShort       'Command cod
        Dim RW As Byte              'Command direction
        ''' <summary>
        ''' Low byte of the sum of both Size bytes, both Command bytes, RW and every Data byte.
        ''' </summary>
        Dim CheckSum As Byte        'CheckSum
        Dim Data() As Byte          'Optional parametres
    End Structure

#End Region

#Region " MIEMBROS DE LA CLASE "

#Region " VARIABLES PRIVADAS "

    ''' <summary>
    ''' Created by StartDiscover only when Nothing, and set back to Nothing by StopDiscover, so each
    ''' start gets a fresh timer.
    ''' </summary>
    Private RequestTimer As System.Timers.Timer
    Private BufferUDP(MAX_BUFFER_SIZE) As Byte
    ''' <summary>
    ''' Keyed by the local IPv4 address text, so each local address gets at most one discoverer,
    ''' even when its interface lists several gateways.
    ''' </summary>
    Private Discoverers As New Dictionary(Of String, clsDiscoverer)
    Private Receiver As Thread
    Private LocalPoint As New IPEndPoint(IPAddress.Any, 60003)
    Private EndPoint As New IPEndPoint(IPAddress.Broadcast, 60000)
    Private SizeReceiveBuffer As Integer = 0
    Private Started As Boolean = False
    ''' <summary>
    ''' Keyed by MAC text such as "00:1A:2B:3C:4D:5E". StopDiscover sets it to Nothing and
    ''' StartDiscover creates it again, so code reached after a stop must not touch it.
    ''' </summary>
    Private Discovered As New Dictionary(Of String, sDISCOVERED_DEVICE)
    ''' <summary>
    ''' Both mutexes are created by StartDiscover and disposed and set to Nothing by StopDiscover;
    ''' hTmrMeldarelDiscTick reads mutProcesaComando only to learn whether discovery is still
    ''' running.
    ''' </summary>
    Private mutDataArrival As System.Threading.Mutex
    Private mutProcesaComando As System.Threading.Mutex

    ''' <summary>
    ''' Both Nothing means every address is accepted; both the same address means a single-unit
    ''' (unicast) search.
    ''' </summary>
    Private startingIpAddress As System.Net.IPAddress = Nothing
    Private endingIpAddress As System.Net.IPAddress = Nothing

    ''' <summary>
    ''' Rebuilt on port 60000 at every successful start; hTmrMeldarelDiscTick exits early while it
    ''' is Nothing.
    ''' </summary>
    Private meldarelDisc As MELDAREL.Tools.MELDAREL_Discover
    Private tmrMeldarelDisc As System.Timers.Timer

    ''' <summary>
    ''' True when one target address was given; it is passed as both arguments of MELDAREL Discover
    ''' and makes StartDiscover call ConfigUnicast.
    ''' </summary>
    Private bUnicast As Boolean

    ''' <summary>
    ''' The address-change handler is attached once per instance and removed only at dispose: Mono's
    ''' NetworkChange fails when its last handler is removed and one is added again at once.
    ''' </summary>
    Private bAddressChangedHandled As Boolean

    ''' <summary>
    ''' True while a restart after an address change found no usable interface; the next address
    ''' change starts the search again.
    ''' </summary>
    Private bResumeOnAddressChange As Boolean

#End Region ' FIN DE: VARIABLES PRIVADAS

#Region "PROPIEDADES"

    'Eventos
    Public Event addDiscovered(ByVal discoveredDevice As sDISCOVERED_DEVICE)

#End Region ' FIN DE: PROPIEDADES

#End Region

#Region "DISPOSE"
    ' Flag para detectar llamadas redundantes
    Private disposedValue As Boolean

    ' Limpieza de recursos
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Runs its cleanup once; disposedValue is set even when called with disposing False, and
        ' then nothing is released.
        If Not Me.disposedValue Then
            If disposing Then

                'detengo el thread receptor del discover
                If Receiver IsNot Nothing Then
                    ' Abort is followed by a 5 ms sleep so the thread gets a moment to end before
                    ' the timers are torn down.
                    Receiver.Abort()
                    Thread.Sleep(5)
                End If

                'detengo el timer del discover MELDAREL
                If tmrMeldarelDisc IsNot Nothing Then
                    tmrMeldarelDisc.Stop()
                    tmrMeldarelDisc.Dispose()
                End If


                'detengo el timer GET discover
                If RequestTimer IsNot Nothing Then
                    RequestTimer.Stop()
                    RequestTimer.Dispose()
                End If

                'Libero el diccionario con lo que se está descubriendo
                If Discoverers.Count > 0 Then
                    ' Each discoverer is disposed here without removing its handler or clearing
                    ' the dictionary.
                    Dim k As Dictionary(Of String, clsDiscoverer).KeyCollection.Enumerator = Discoverers.Keys.GetEnumerator()
                    While k.MoveNext()
                        Discoverers(k.Current).Dispose()
                    End While
                End If

                'Libero el diccionario con lo que ha sido descubierto con anterioridad
                If Discovered IsNot Nothing AndAlso Discovered.Count > 0 Then Discovered.Clear()

                If meldarelDisc IsNot Nothing Then meldarelDisc.Dispose()

                ' Matches the single AddHandler in StartDiscover; a RemoveHandler for a delegate
                ' that was never added does nothing in VB.
                RemoveHandler System.Net.NetworkInformation.NetworkChange.NetworkAddressChanged, AddressOf hAddressChangedCallback

                Receiver = Nothing

            End If
        End If
        Me.disposedValue = True
    End Sub

#End Region

#Region "METODOS PUBLICOS"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Llamada de revisión a Dispose(ByVal disposing As Boolean).
        Dispose(True)
        ' Dispose(True) has already released the managed resources, so finalization is suppressed.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Nothing when the search covers all addresses; otherwise the stored start of the single
    ''' address or range.
    ''' </summary>
    Public ReadOnly Property StartIP As System.Net.IPAddress
        Get
            Return Me.startingIpAddress
        End Get
    End Property

    Public ReadOnly Property EndIP As System.Net.IPAddress
        Get
            Return Me.endingIpAddress
        End Get
    End Property


    ''' <summary>
    ''' Passes the same text to every discoverer, so it goes out once on each local address that had
    ''' a working discoverer at start.
    ''' </summary>
    Public Sub SendData(ByVal Data As String)

        Dim dataByte() As Byte
        Dim AEncoding As New ASCIIEncoding()
        dataByte = AEncoding.GetBytes(Data)

        Dim k As Dictionary(Of String, clsDiscoverer).KeyCollection.Enumerator = Discoverers.Keys.GetEnumerator()
        While k.MoveNext()
            Discoverers(k.Current).SendData(Data)
        End While

    End Sub


    ''' <summary>
    ''' Inicia la búsqueda de equipos NEO240En conectados a ethernet
    ''' </summary>
    Public Sub StartDiscover(Optional ByVal remoteIp1 As IPAddress = Nothing, Optional ByVal remoteIp2 As IPAddress = Nothing)

#If Not PLD_MELDAREL Then

        ' When PLD_MELDAREL is defined, the whole body is compiled out and StartDiscover does
        ' nothing.
        Dim LocalIp As String = String.Empty
        Dim LocalMask As String = String.Empty
        Dim intIp As UInt32 = 0
        Dim intMask As UInt32 = 0

        ' A call while already started is ignored, which is why the pSet methods call StopDiscover
        ' first.
        If Started = False Then

            ' Unicast is assumed off and turned on only in the single-address cases below.
            bUnicast = False

            mutDataArrival = New Mutex
            mutProcesaComando = New Mutex

            If remoteIp1 IsNot Nothing Or remoteIp2 IsNot Nothing Then
                If remoteIp1 IsNot Nothing AndAlso remoteIp2 Is Nothing Then
                    bUnicast = True
                    startingIpAddress = remoteIp1
                    endingIpAddress = remoteIp1
                    remoteIp2 = remoteIp1
                ElseIf remoteIp1 Is Nothing AndAlso remoteIp2 IsNot Nothing Then
                    bUnicast = True
                    startingIpAddress = remoteIp2
                    endingIpAddress = remoteIp2
                    remoteIp1 = remoteIp2
                ElseIf fiCompareIpAddresses(remoteIp1, remoteIp2) = 0 Then
                    startingIpAddress = remoteIp1
                    endingIpAddress = remoteIp1
                    bUnicast = True
                ElseIf fiCompareIpAddresses(remoteIp1, remoteIp2) < 0 Then
                    ' The two ends are stored in the order the range check in hTmrMeldarelDiscTick
                    ' expects, whichever order they were passed in.
                    startingIpAddress = remoteIp2
                    endingIpAddress = remoteIp1
                Else
                    startingIpAddress = remoteIp1
                    endingIpAddress = remoteIp2
                End If

            Else
                'buscar todos los equipos conectados en los diferentes bloques ip/mascara
                startingIpAddress = Nothing
                endingIpAddress = Nothing
            End If

            ' For a range, neither the discoverers nor the MELDAREL poll get a single target. The range
            ' is checked on the replies (DataArrival) and on MELDAREL poll results.
            If Not Object.Equals(startingIpAddress, endingIpAddress) Then remoteIp1 = Nothing


            ' Discovered is Nothing after StopDiscover, so it is created again here; otherwise old
            ' entries are dropped so every unit is reported afresh.
            If Discovered Is Nothing Then
                Discovered = New Dictionary(Of String, sDISCOVERED_DEVICE)
            Else
                Discovered.Clear()
            End If

            ' Discoverers left from an earlier start are stopped, detached from DataArrival and
            ' disposed before the interfaces are scanned again.
            If Discoverers.Count > 0 Then
                Dim k As Dictionary(Of String, clsDiscoverer).KeyCollection.Enumerator = Discoverers.Keys.GetEnumerator()
                While k.MoveNext()
                    Dim keyDiscoverers As String = k.Current
                    Discoverers(keyDiscoverers).StopDiscoverer()
                    RemoveHandler Discoverers(keyDiscoverers).evDataArrival, AddressOf DataArrival
                    Discoverers(keyDiscoverers).Dispose()
                End While
                Discoverers.Clear()
            End If

            ' Loopback interfaces are skipped. Interfaces with gateways are handled once for each
            ' gateway and give the discoverer that gateway; the others give it Nothing.
            Dim nc() As NetworkInterface = NetworkInterface.GetAllNetworkInterfaces

            If nc IsNot Nothing AndAlso nc.Length > 0 Then

                Dim n As NetworkInterface
                For Each n In nc

                    If n.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                        If n.GetIPProperties.GatewayAddresses.Count > 0 Then
                            Dim g As GatewayIPAddressInformation
                            For Each g In n.GetIPProperties.GatewayAddresses

                                ' The status is checked inside the gateway loop, so a down
                                ' interface contributes nothing however many gateways it lists.
                                If n.OperationalStatus = OperationalStatus.Up Then

                                    Dim a As UnicastIPAddressInformation
                                    For Each a In n.GetIPProperties.UnicastAddresses
                                        If a.Address.AddressFamily = AddressFamily.InterNetwork Then 'ipv4
                                            ' LocalMask is not reset for each address, so an
                                            ' address with no IPv4 mask is given the last mask
                                            ' read.
                                            LocalIp = a.Address.ToString
                                            If a.IPv4Mask IsNot Nothing Then
                                                LocalMask = a.IPv4Mask.ToString
                                            End If
                                            ' The ContainsKey check means that with several
                                            ' gateways, only the first gateway reaching this point
                                            ' is bound to a given local address.
                                            If LocalIp <> String.Empty AndAlso LocalIp <> "127.0.0.1" AndAlso Not Discoverers.ContainsKey(LocalIp) And n.GetIPProperties.GetIPv4Properties IsNot Nothing Then

                                                Dim nd As New clsDiscoverer
                                                AddHandler nd.evDataArrival, AddressOf DataArrival
                                                ' remoteIp1 is the single target, or Nothing for a
                                                ' range or a full search. A discoverer that fails to
                                                ' start is disposed and never kept.
                                                If nd.StartDiscoverer(n.GetIPProperties.GetIPv4Properties.Index, System.Net.IPAddress.Parse(LocalIp), System.Net.IPAddress.Parse(LocalMask), remoteIp1, g.Address) Then
                                                    Discoverers.Add(LocalIp, nd)
                                                Else
                                                    nd.Dispose()
                                                End If
                                            Else
                                                System.Threading.Thread.Sleep(1)
                                            End If
                                        Else
                                            System.Threading.Thread.Sleep(1)
                                        End If
                                    Next

                                End If
                            Next

                        Else
                            ' Same "Up" check as the gateway branch, made by the enum's name text.
                            If n.OperationalStatus.ToString = "Up" Then
                                For Each a As UnicastIPAddressInformation In n.GetIPProperties.UnicastAddresses
                                    If a.Address.AddressFamily = AddressFamily.InterNetwork Then 'ipv4

                                        If a.Address IsNot Nothing Then
                                            LocalIp = a.Address.ToString

                                            If a.IPv4Mask IsNot Nothing Then LocalMask = a.IPv4Mask.ToString
                                            If LocalIp <> String.Empty AndAlso LocalIp <> "127.0.0.1" AndAlso Not Discoverers.ContainsKey(LocalIp) AndAlso n.GetIPProperties.GetIPv4Properties IsNot Nothing Then

                                                Dim nd As New clsDiscoverer
                                                AddHandler nd.evDataArrival, AddressOf DataArrival
                                                If nd.StartDiscoverer(n.GetIPProperties.GetIPv4Properties.Index, System.Net.IPAddress.Parse(LocalIp), System.Net.IPAddress.Parse(LocalMask), remoteIp1, Nothing) Then
                                                    Discoverers.Add(LocalIp, nd)
                                                Else
                                                    nd.Dispose()
                                                End If

                                            Else
                                                System.Threading.Thread.Sleep(1)
                                            End If

                                        Else
                                            System.Threading.Thread.Sleep(1)
                                        End If

                                    Else
                                        System.Threading.Thread.Sleep(1)
                                    End If

                                Next
                            End If
                        End If

                    End If

                Next

            End If

            ' With no working discoverer, nothing else starts and Started stays False;
            ' hAddressChangedCallback then sets bResumeOnAddressChange so a later address change
            ' tries again.
            If Discoverers.Count <> 0 Then

                ' Create a timer 
                If RequestTimer Is Nothing Then
                    RequestTimer = New System.Timers.Timer(DISCOVER_START_INTERVAL)
                    AddHandler RequestTimer.Elapsed, AddressOf OnTimedEvent
                    ' Enable the timer.
                    RequestTimer.Enabled = True
                End If

                ' Sends the first discovery command at once instead of waiting for the first timer
                ' tick.
                foSendDiscoverCmd()

                If meldarelDisc IsNot Nothing Then
                    meldarelDisc.Dispose()
                    meldarelDisc = Nothing
                End If
                ' Any MELDAREL helper from an earlier start is disposed first, so only one exists
                ' at a time.
                meldarelDisc = New MELDAREL.Tools.MELDAREL_Discover(60000)

                ' The old poll timer is stopped and disposed but its handler is not removed; the
                ' new timer object gets its own handler below.
                If tmrMeldarelDisc IsNot Nothing Then
                    tmrMeldarelDisc.Stop()
                    tmrMeldarelDisc.Dispose()
                End If
                tmrMeldarelDisc = New System.Timers.Timer
                ' hTmrMeldarelDiscTick stops this timer while it runs and restarts it afterwards. MELDAREL
                ' polls therefore never overlap, and each starts 500 ms after the previous one
                ' ends.
                tmrMeldarelDisc.Interval = 500

                ' In every unicast case remoteIp1 holds the single address, and the range reset
                ' above leaves it alone because start and end are equal.
                If bUnicast = True Then
                    meldarelDisc.ConfigUnicast(remoteIp1.ToString, 60000)
                End If

                AddHandler Me.tmrMeldarelDisc.Elapsed, AddressOf hTmrMeldarelDiscTick
                tmrMeldarelDisc.Start()

                ' Set last, because hTmrMeldarelDiscTick and hAddressChangedCallback check it.
                Started = True

                ' The flag keeps the address-change handler from being attached twice across
                ' repeated start and stop cycles.
                If Not bAddressChangedHandled Then
                    AddHandler System.Net.NetworkInformation.NetworkChange.NetworkAddressChanged, AddressOf hAddressChangedCallback
                    bAddressChangedHandled = True
                End If
            End If

        End If

#End If

    End Sub

    ''' <summary>
    ''' Detiene la búsqueda de equipos NEO240En conectados a ethernet
    ''' </summary>
    Public Sub StopDiscover()

#If Not PLD_MELDAREL Then

        ' An explicit stop cancels any pending resume; hAddressChangedCallback sets it again after
        ' its own restart if needed.
        bResumeOnAddressChange = False

        If Started = True Then

            ' Cleared first, so an MELDAREL poll finishing during the stop does not restart its timer.
            Started = False

            ' Once mutProcesaComando is Nothing, hTmrMeldarelDiscTick stops raising events.
            If mutDataArrival IsNot Nothing Then
                mutDataArrival.Dispose()
                mutDataArrival = Nothing
            End If
            If mutProcesaComando IsNot Nothing Then
                mutProcesaComando.Dispose()
                mutProcesaComando = Nothing
            End If

            ' The handler is removed before the timer is disabled and disposed, so a later Elapsed
            ' does not reach OnTimedEvent.
            If RequestTimer IsNot Nothing Then
                RemoveHandler RequestTimer.Elapsed, AddressOf OnTimedEvent
                RequestTimer.Enabled = False
                RequestTimer.Close()
                RequestTimer.Dispose()
                RequestTimer = Nothing
            End If

            ' Each discoverer is detached from DataArrival before it is stopped, so late replies
            ' are not processed during teardown.
            If Discoverers.Count > 0 Then
                Dim k As Dictionary(Of String, clsDiscoverer).KeyCollection.Enumerator = Discoverers.Keys.GetEnumerator()
                While k.MoveNext()
                    Dim keyDiscoverers As String = k.Current
                    RemoveHandler Discoverers(keyDiscoverers).evDataArrival, AddressOf DataArrival
                    Discoverers(keyDiscoverers).StopDiscoverer()
                    Discoverers(keyDiscoverers).Dispose()
                End While

                Discoverers.Clear()
            End If

            ' Discovered becomes Nothing here; hTmrMeldarelDiscTick checks mutProcesaComando,
            ' already Nothing, before touching it.
            If Discovered IsNot Nothing Then
                Discovered.Clear()
                Discovered = Nothing
            End If

            ' The timer reference is kept after Dispose; the next StartDiscover replaces it, and
            ' hTmrMeldarelDiscTick does not restart it because Started is False.
            If tmrMeldarelDisc IsNot Nothing Then
                tmrMeldarelDisc.Stop()
                tmrMeldarelDisc.Dispose()
            End If

            If meldarelDisc IsNot Nothing Then
                meldarelDisc.Dispose()
            End If

        End If

#End If

    End Sub

    Public Function fbDiscoverIsStarted() As Boolean
        Return Started
    End Function

    ''' <summary>
    ''' The addresses are parsed after StopDiscover, so an invalid string throws FormatException and
    ''' leaves discovery stopped.
    ''' </summary>
    Public Sub pSetDiscoverFromHereToThere(ByVal startIp As String, ByVal endIp As String)
        StopDiscover()
        StartDiscover(System.Net.IPAddress.Parse(startIp), System.Net.IPAddress.Parse(endIp))
    End Sub

    ''' <summary>
    ''' One address with no second one makes StartDiscover run a unicast search of that unit.
    ''' </summary>
    Public Sub pSetDiscoverThis(ByVal ip As String)
        StopDiscover()
        StartDiscover(System.Net.IPAddress.Parse(ip), Nothing)
    End Sub

    ''' <summary>
    ''' No addresses: every usable interface is searched and no range filter is applied.
    ''' </summary>
    Public Sub pSetDiscoverall()
        StopDiscover()
        StartDiscover(Nothing, Nothing)
    End Sub

#End Region ' FIN DE: METODOS PUBLICOS

#Region "EVENTOS"

    ''' <summary>
    ''' Runs on a thread-pool thread; each tick resends the discovery command on every interface.
    ''' </summary>
    Private Sub OnTimedEvent(ByVal source As System.Object, ByVal e As System.Timers.ElapsedEventArgs)

        ' Static flag: a tick that arrives while the previous one is still sending is skipped, not
        ' queued.
        Static InsideTimer As Boolean = False

        If InsideTimer = False Then

            InsideTimer = True

            ' The first tick moves the timer from DISCOVER_START_INTERVAL to DISCOVER_INTERVAL;
            ' later ticks find it already set.
            If RequestTimer.Interval <> DISCOVER_INTERVAL Then
                RequestTimer.Interval = DISCOVER_INTERVAL
            End If

            Call foSendDiscoverCmd()

            InsideTimer = False

        End If

    End Sub

#End Region ' FIN DE: EVENTOS

#Region "FUNCIONES PRIVADAS"

    ''' <summary>
    ''' Resolves the local host name on every call and compares the text form of each address with
    ''' ip; an IPv6 address matches only if its text is identical.
    ''' </summary>
    Private Function isMyIP(ByVal ip As String) As Boolean
        Dim myIP As IPAddress
        Dim localhostname As String
        Dim iphostentry As IPHostEntry
        localhostname = Dns.GetHostName()
        iphostentry = Dns.GetHostEntry(localhostname)
        For Each myIP In iphostentry.AddressList
            If myIP.ToString = ip Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Handles one received frame. The static flag drops frames that arrive while another is being
    ''' processed, and Finally clears it even when parsing throws.
    ''' </summary>
    Private Sub procesa_NEO240EN_Command(ByVal localIp As String, ByVal comando As Byte(), ByVal remoteIp As String)

        Static ProcessCommandRunning As Boolean = False

        If ProcessCommandRunning = False Then

            ProcessCommandRunning = True

            Try

                Dim _Comando() As Byte
                ' Parsing works on a private copy, and the copy is what procesa_Discover_Response
                ' receives by reference.
                ReDim _Comando(comando.Length - 1)
                System.Buffer.BlockCopy(comando, 0, _Comando, 0, comando.Length)

                ' The command code is read high byte first; bytes &H4E then &H2F give &H4E2F. A
                ' frame shorter than 4 bytes throws here and is silently dropped.
                Dim Command As UShort = (_Comando(2) * 256) + _Comando(3) 'Buscamos el código de la instrucción

                ' Only discovery replies are handled; any other command code is ignored.
                Select Case Command
                    Case NEO240EN_COMMAND_GET_DISCOVER
                        procesa_Discover_Response(localIp, _Comando, remoteIp)
                End Select

            Catch ex As Exception
            Finally
                ProcessCommandRunning = False
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Parses a discovery reply. From offset 8 it holds: the model, ending in zero; a 36-byte key
    ''' right after that terminator; one skipped byte; 6 MAC bytes; one more skipped byte; then
    ''' zero-terminated serial, an unused field, firmware version, location and description; then
    ''' optional ZALROVIO records. Any field running past the end of the buffer throws, and the Catch
    ''' drops the whole reply.
    ''' </summary>
    Private Sub procesa_Discover_Response(ByVal localIp As String, ByRef command As Byte(), ByVal remoteIp As String)
        Try
            'ponemos correctamente el mac address
            Dim carIndex As Integer
            Dim Bytes() As Byte
            Dim dispositivo_descubierto As New sDISCOVERED_DEVICE
            Dim token As Integer

            ' Holds the 36 bytes of the unit key exactly as sent, including any zero bytes.
            Bytes = New Byte(35) {}

            dispositivo_descubierto.type = String.Empty
            dispositivo_descubierto.model = String.Empty
            dispositivo_descubierto.key = String.Empty
            dispositivo_descubierto.ip = remoteIp
            dispositivo_descubierto.mac = String.Empty
            dispositivo_descubierto.serial = String.Empty
            dispositivo_descubierto.versionFW = String.Empty
            dispositivo_descubierto.location = String.Empty
            dispositivo_descubierto.description = String.Empty
            dispositivo_descubierto.lastSeen = String.Empty

            'Paso 1: sacamos el modelo
            carIndex = 8    'posición del primer carácter del modelo
            Dim modelLen As Integer = 0
            ' A reply that ends exactly at offset 8 parses nothing and raises nothing; a shorter
            ' one throws on the first read and is dropped.
            If carIndex <> command.Length Then
                modelLen = 0
                Do While (command(carIndex) <> 0)
                    dispositivo_descubierto.model &= Encoding.ASCII.GetString(command, carIndex, 1)
                    carIndex += 1
                    modelLen += 1
                Loop


                'Paso 2: sacamos la key
                carIndex += 1 ' saltamos el delimitador de fin del modelo
                ' Example: with model "AB" at offsets 8 and 9 and its terminator at 10, the key
                ' fills 11 to 46, 47 is skipped, and the MAC starts at 48.
                Array.Copy(command, carIndex, Bytes, 0, 36)
                dispositivo_descubierto.key = System.Text.Encoding.ASCII.GetString(Bytes)


                'Paso 3: sacamos la mac (modificada para adaptarla a la lib MELDAREL)
                carIndex += 36
                carIndex += 1 'apuntamos al primer octeto de la mac

                For token = 0 To 5
                    ' Hex gives upper-case digits without a leading zero, so a zero is added: byte
                    ' &H0A becomes "0A".
                    If Hex(command(carIndex)).Length = 1 Then dispositivo_descubierto.mac &= "0"
                    dispositivo_descubierto.mac &= Hex(command(carIndex))
                    If token < 5 Then
                        dispositivo_descubierto.mac &= ":"
                    End If
                    carIndex += 1
                Next
                ' After the 6 MAC bytes one more byte is skipped; in the example above the serial
                ' then starts at offset 55.
                carIndex += 1

                'Paso 4: sacamos el serial
                modelLen = 0
                Do While (command(carIndex) <> 0)
                    dispositivo_descubierto.serial &= Encoding.ASCII.GetString(command, carIndex, 1)
                    carIndex += 1
                    modelLen += 1
                Loop
                carIndex += 1 'saltamos el delimitador de fin de serial

                'Paso 5: saltamos el campo siguiente
                modelLen = 0
                ' This field is walked to its terminator but its content is not kept.
                Do While (command(carIndex) <> 0)
                    carIndex += 1
                    modelLen += 1
                Loop
                carIndex += 1   'saltamos el delimitador de fin del campo

                'Paso 6: sacamos la versión del FW
                modelLen = 0
                Do While (command(carIndex) <> 0)
                    dispositivo_descubierto.versionFW &= Encoding.ASCII.GetString(command, carIndex, 1)
                    carIndex += 1
                    modelLen += 1
                Loop
                carIndex += 1  ' saltamos el delimitador de fin de versión

                'Paso 7: sacamos la localización
                modelLen = 0
                Do While (command(carIndex) <> 0)
                    dispositivo_descubierto.location &= Encoding.ASCII.GetString(command, carIndex, 1)
                    carIndex += 1
                    modelLen += 1
                Loop

                carIndex += 1   'saltamos el delimitador de fin de localización

                'Paso 8: sacamos la descripción
                modelLen = 0
                Do While (command(carIndex) <> 0)
                    dispositivo_descubierto.description &= Encoding.ASCII.GetString(command, carIndex, 1)
                    carIndex += 1
                    modelLen += 1
                Loop

                ' Also sets the unit's type and description; a reply with an unrecognised model is
                ' dropped without an event.
                If fbCheckDeviceDiscovered(dispositivo_descubierto) = True Then

                    ' For a null key, a key from General.GenerateKey is sent to the sender's port
                    ' 60000 through the discoverer for localIp, and this reply is not reported.
                    If dispositivo_descubierto.key = NULL_EQUIPMENT_KEY Then
                        'Este modelo tiene key nula
                        'Debemos asignar una key
                        Dim keyEncoding As New System.Text.ASCIIEncoding
                        Call foSetKey(localIp, keyEncoding.GetBytes(General.GenerateKey), New System.Net.IPEndPoint(IPAddress.Parse(remoteIp), 60000))
                        keyEncoding = Nothing
                        Exit Sub
                    End If

                    ' Discovered is keyed by MAC and keeps the data of the first reply. If the MELDAREL
                    ' poll has already seen this MAC, the MELDAREL address replaces the sender address
                    ' in what is reported.
                    If Discovered.ContainsKey(dispositivo_descubierto.mac) = False Then
                        ' The copy stored here has an empty lastSeen, because lastSeen is set only
                        ' after the structure has been copied into the dictionary.
                        Discovered.Add(dispositivo_descubierto.mac, dispositivo_descubierto)
                    Else
                        If Discovered(dispositivo_descubierto.mac).ldadisc = True Then
                            dispositivo_descubierto.ip = Discovered(dispositivo_descubierto.mac).ip
                        End If
                    End If

                    ' Every accepted reply raises an event, including repeat replies from a MAC
                    ' that is already stored.
                    dispositivo_descubierto.lastSeen = Now.ToString(DateFormat & " HH:mm:ss", clsNEOcGUI.currentCulture)
                    ' Handlers run here, on this thread, before any ZALROVIO records are parsed.
                    RaiseEvent addDiscovered(dispositivo_descubierto)

                    'Comprobamos si es compatible con ZALROVIO

                    If fbCheckModelWithZALROVIO(dispositivo_descubierto.model) Then

                        ' carIndex sits on the description terminator. ZALROVIO records are read while
                        ' at least 10 bytes remain; a shorter tail is ignored.
                        token = command.Length - carIndex - 1
                        ' token holds the bytes left; example: a 100-byte reply with carIndex at
                        ' 80 leaves 19, so a record is read.
                        While token >= 10

                            Dim d As New sDISCOVERED_DEVICE

                            d.type = String.Empty
                            d.model = String.Empty
                            d.key = String.Empty
                            d.ip = dispositivo_descubierto.ip
                            d.mac = String.Empty
                            d.serial = String.Empty
                            d.versionFW = String.Empty
                            d.location = String.Empty
                            d.description = String.Empty
                            d.lastSeen = String.Empty
                            d.isZALROVIO = True

                            ' Each record holds the ZALROVIO address byte, a type code, a priority
                            ' byte, then firmware text of at most 32 characters ending in zero.
                            carIndex += 1 'ponemos el índice de lectura posición del primer carácter de la dirección ZALROVIO
                            ' The record's first byte is the ZALROVIO address, taken as the byte
                            ' after the previous terminator.
                            d.ACSIdir = command(carIndex)
                            carIndex += 1
                            ' The type code picks model, type and description; any code other than
                            ' 1 to 7 is reported as STR_SYS_UNKNOWN.
                            Select Case command(carIndex)
                                Case 1 ' sys_mic_pa
                                    d.model = mdlOEM.STR_SYS_MIC_PA
                                    d.type = "mpsmic"
                                    d.description = My.Resources.StringResources.MPSdesc
                                Case 7 ' sys_mic_pa_plus
                                    d.model = mdlOEM.STR_SYS_MIC_PA_PLUS
                                    d.type = "mpsmicplus"
                                    d.description = My.Resources.StringResources.MPSdesc
                                Case 2 ' sys_mic_e
                                    d.model = mdlOEM.STR_SYS_MIC_E
                                    d.type = "vapmic"
                                    d.description = My.Resources.StringResources.VAPdesc
                                Case 3 ' sys_ctrl8060
                                    d.model = mdlOEM.STR_SYS_CTRL_8060
                                    d.type = "neomaster"
                                    d.description = My.Resources.StringResources.Controlador
                                Case 4 ' sys_one
                                    d.model = mdlOEM.STR_SYS_ONE
                                    d.type = "one"
                                    d.description = mdlOEM.STR_SYS_ONE
                                Case 5 ' sys_nexo
                                    d.model = mdlOEM.STR_SYS_NEXO
                                    d.type = "nexoacsi"
                                    d.description = mdlOEM.STR_SYS_NEXO
                                Case 6 ' sys_mic_e_fes
                                    d.model = mdlOEM.STR_SYS_VAP1FES
                                    d.type = "vapdemic"
                                    d.description = mdlOEM.STR_SYS_VAP1FES
                                Case Else
                                    d.model = mdlOEM.STR_SYS_UNKNOWN
                                    d.type = mdlOEM.STR_SYS_UNKNOWN
                                    d.description = mdlOEM.STR_SYS_UNKNOWN
                            End Select

                            carIndex += 1
                            d.ACSIprio = command(carIndex)  'prioridad del equipo ZALROVIO

                            carIndex += 1 'nos movemos a la posiciónd de la versión del firmware
                            token = 0
                            d.versionFW = String.Empty
                            ' Reading stops at a zero byte or after 32 characters, whichever comes
                            ' first; the increment at the top of the next record skips the byte
                            ' where it stopped.
                            Do While (token < 32 And command(carIndex) <> 0)
                                d.versionFW &= Encoding.ASCII.GetString(command, carIndex, 1)
                                carIndex += 1
                                token += 1
                            Loop

                            d.lastSeen = dispositivo_descubierto.lastSeen
                            d.ip = dispositivo_descubierto.ip
                            d.mac = dispositivo_descubierto.mac
                            ' Sub-units share the controller's MAC and IP, so the decimal ZALROVIO
                            ' address makes the key unique: address 12 gives the controller's key
                            ' followed by "-12". Sub-units are raised as events but never stored
                            ' in Discovered.
                            d.key = dispositivo_descubierto.key & "-" & d.ACSIdir.ToString

                            ' Sub-unit events share the controller's lastSeen, IP and MAC. A
                            ' record that runs past the end throws; events already raised stand,
                            ' and the rest is dropped.
                            RaiseEvent addDiscovered(d)

                            ' Bytes left are recounted from the new position; once fewer than 10
                            ' remain, the loop ends.
                            token = command.Length - carIndex

                        End While

                    End If


                End If

            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub foSendDiscoverCmd()

        Dim cmd As New Collection
        Dim bytesToSend As Byte()
        ' Builds a 7-byte frame: length 00 01, the command code, RW 1, a checksum, and one data
        ' byte of 1.
        bytesToSend = convert_Command_To_NEO240EN_Protocol(NEO240EN_COMMAND_GET_DISCOVER, UDP_GET, {1})
        SendData(bytesToSend)

        bytesToSend = Nothing

    End Sub

    ''' <summary>
    ''' ASCII-encodes the key and sends it to one unit through the discoverer bound to localIp; a
    ''' localIp with no discoverer throws KeyNotFoundException.
    ''' </summary>
    Public Sub foSetKey(ByVal localIp As String, ByVal key As String, ByVal endpoint As IPEndPoint)

        Dim cmd As New Collection
        Dim bytesToSend As Byte()

        Dim aEncoding As New ASCIIEncoding()
        bytesToSend = convert_Command_To_NEO240EN_Protocol(NEO240EN_COMMAND_SET_KEY, UDP_SET, aEncoding.GetBytes(key))

        Discoverers(localIp).SendData(bytesToSend, endpoint)

        bytesToSend = Nothing
        aEncoding = Nothing

    End Sub

    ''' <summary>
    ''' Same as the string overload, but takes the key bytes ready-made; procesa_Discover_Response
    ''' uses it for units that reply with the null key.
    ''' </summary>
    Private Sub foSetKey(ByVal localIp As String, ByVal key As Byte(), ByVal endpoint As IPEndPoint)

        Dim cmd As New Collection
        Dim bytesToSend As Byte()

        bytesToSend = convert_Command_To_NEO240EN_Protocol(NEO240EN_COMMAND_SET_KEY, UDP_SET, key)

        Discoverers(localIp).SendData(bytesToSend, endpoint)

        bytesToSend = Nothing

    End Sub

    ''' <summary>
    ''' Frame layout: bytes 0 and 1 give the data length and bytes 2 and 3 the command, both high
    ''' byte first, then byte 4 RW, byte 5 the checksum, then the data.
    ''' </summary>
    Private Function convert_Command_To_NEO240EN_Protocol(ByVal Command As UShort, ByVal RW As Byte, ByVal Param() As Byte) As Byte()

        Dim Response(5) As Byte
        Dim NeoCommand As sNEO240EN_Protocolo
        NeoCommand.Size = 0
        Dim LenghtHex() As Byte
        Dim CommandHex() As Byte

        ' Size is a UShort, so a Param of more than 65535 bytes makes this addition throw
        ' OverflowException.
        If Not Param Is Nothing Then NeoCommand.Size += Param.Length
        NeoCommand.Command = Command
        NeoCommand.RW = RW

        ' BitConverter gives host byte order, and the reversal puts the high byte first on
        ' little-endian hosts.
        CommandHex = BitConverter.GetBytes(Command)
        Array.Reverse(CommandHex)
        LenghtHex = BitConverter.GetBytes(NeoCommand.Size)
        Array.Reverse(LenghtHex)

        Dim TotalSum As UInt64
        TotalSum = LenghtHex(0)
        TotalSum += LenghtHex(1)
        TotalSum += CommandHex(0)
        TotalSum += CommandHex(1)
        TotalSum += NeoCommand.RW

        If Not Param Is Nothing Then
            Dim i As Integer
            NeoCommand.Data = Param
            For i = 0 To Param.Length - 1
                TotalSum += NeoCommand.Data(i)
            Next
        End If

        ' Worked example for the discovery request: 0 + 1 + &H4E + &H2F + 1 + 1 = 128, so the
        ' checksum is &H80.
        TotalSum = TotalSum Mod 256
        NeoCommand.CheckSum = TotalSum

        Response(0) = LenghtHex(0)
        Response(1) = LenghtHex(1)
        Response(2) = CommandHex(0)
        Response(3) = CommandHex(1)
        Response(4) = NeoCommand.RW
        Response(5) = NeoCommand.CheckSum

        'devolvemos la respuesta preparada
        If Not Param Is Nothing Then
#If __MONO__ Then
            Dim buff(Response.Length + Param.Length - 1) As Byte
#Else
            Dim buff(Response.Length + Param.Length - 1) As Byte
#End If
            System.Buffer.BlockCopy(Response, 0, buff, 0, Response.Length)
            System.Buffer.BlockCopy(Param, 0, buff, Response.Length, Param.Length)
            Return buff
        Else
            Return Response
        End If

    End Function

    ''' <summary>
    ''' Checks a received frame, whose header is 8 bytes: bytes 0 to 4 and 6 to 7 plus dLen data
    ''' bytes from offset 8 are summed, skipping byte 5, the checksum itself. A dLen larger than the
    ''' buffer throws IndexOutOfRangeException.
    ''' </summary>
    Private Function check_NEO240EN_CheckSum(ByVal Command() As Byte) As Boolean
        Dim sum As Long
        Dim receivedCheckSum As Byte = Command(5)
        Dim dLen As UInt16 = (Command(0) * 256) + Command(1)
        sum = Command(0)
        sum += Command(1)
        sum += Command(2)
        sum += Command(3)
        sum += Command(4)
        sum += Command(6)
        sum += Command(7)
        If dLen <> 0 Then
            Dim token As UShort
            For token = 0 To dLen - 1
                sum += Command(8 + token)
            Next
        End If

        If receivedCheckSum = (sum Mod 256) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Accepts or rejects a unit by model and, through ByRef, fills in its type and description.
    ''' The model is upper-cased and trailing asterisks are removed first; the first matching branch
    ''' wins.
    ''' </summary>
    Friend Shared Function fbCheckDeviceDiscovered(ByRef dd As sDISCOVERED_DEVICE) As Boolean

        Dim model As String = dd.model.ToUpper.TrimEnd("*"c)
        Dim result As Boolean = False

        If Array.IndexOf(DISCOVER_SYS_CTRL_MODELS, model) >= 0 Then
            dd.type = "neomaster"
            dd.description = "NEO Controller"
            result = True
        ElseIf Array.IndexOf(DISCOVER_SYS_CTRL_PLUS_MODELS, model) >= 0 Then
            dd.type = "neomasterplus"
            dd.description = "NEO+ Controller"
            result = True
        ElseIf Array.IndexOf(DISCOVER_SYS_EXT_MODELS, model) >= 0 Then
            dd.type = "neoextension"
            dd.description = "NEO Extension"
            result = True
        ElseIf Array.IndexOf(DISCOVER_SYS_EXT_PLUS_MODELS, model) >= 0 Then
            dd.type = "neoextensionplus"
            dd.description = "NEO+ Extension"
            result = True
        ElseIf model = My.Resources.OEM.SYS_MIC_PA OrElse model = My.Resources.MELDAREL.SYS_MIC_PA Then
            dd.type = "mpsmic"
            dd.description = My.Resources.StringResources.MPSdesc
            result = True
        ElseIf model = My.Resources.OEM.SYS_MIC_PA_PLUS OrElse model = My.Resources.MELDAREL.SYS_MIC_PA_PLUS Then
            dd.type = "mpsmicplus"
            dd.description = My.Resources.StringResources.MPSdesc
            result = True
        ElseIf model = My.Resources.OEM.SYS_MIC_E OrElse model = My.Resources.MELDAREL.SYS_MIC_E Then
            dd.type = "vapmic"
            dd.description = My.Resources.StringResources.VAPdesc
            result = True
        ElseIf model = My.Resources.OEM.SYS_MIC_E_FES OrElse model = My.Resources.MELDAREL.SYS_MIC_E_FES Then
            dd.type = "vapdemic"
            dd.description = STR_SYS_VAP1FES
            result = True

        ElseIf model = My.Resources.OEM.SYS_NEXO OrElse model = My.Resources.MELDAREL.SYS_NEXO Then
            ' A Nexo model is accepted only when the entry is already flagged isZALROVIO.
            If dd.isZALROVIO = True Then
                dd.type = "nexoacsi"
                dd.type = STR_SYS_NEXO
                result = True
            Else
                result = False
            End If

        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Only replies from these three controller models are scanned for ZALROVIO records.
    ''' </summary>
    Private Function fbCheckModelWithZALROVIO(ByVal model As String) As Boolean

        Dim auxModel As String
        Dim result As Boolean

        'quitamos un asterisco del final
        auxModel = model.TrimEnd("*"c)

        If auxModel = mdlOEM.STR_SYS_CTRL_8060 OrElse
           auxModel = mdlOEM.STR_SYS_CTRL_8060_STANDALONE OrElse
           auxModel = mdlOEM.STR_SYS_CTRL_8060_PLUS Then

            result = True
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Runs on a timer thread. Stopping the timer first and restarting it at the end, or in the
    ''' error handler, keeps polls from overlapping.
    ''' </summary>
    Private Sub hTmrMeldarelDiscTick(ByVal sender As Object, ByVal e As EventArgs)

        On Error GoTo errorHandler

        tmrMeldarelDisc.Stop()

        ' Returning here leaves the timer stopped, so polling resumes only when StartDiscover
        ' creates a new helper and timer.
        If meldarelDisc Is Nothing Then Exit Sub

        ' Blocks this timer thread until the MELDAREL search returns; GetFoundDevices then gives
        ' its results.
        meldarelDisc.Discover(bUnicast, bUnicast)

        Dim l As MELDAREL.Tools.MELDAREL_Discover.sMELDAREL_DEVICE() = meldarelDisc.GetFoundDevices
        If l IsNot Nothing Then
            Dim dev As MELDAREL.Tools.MELDAREL_Discover.sMELDAREL_DEVICE
            For Each dev In l
                Dim pdd As sDISCOVERED_DEVICE = New NEOc.clsDiscover.sDISCOVERED_DEVICE
                pdd.ip = dev.ip
                pdd.mac = dev.mac
                pdd.versionFW = dev.fwVer
                pdd.serial = dev.serial
                pdd.model = dev.model
                pdd.lastSeen = Now.ToString(DateFormat & " HH:mm:ss", clsNEOcGUI.currentCulture)

                pdd.key = String.Empty
                pdd.location = String.Empty
                pdd.ldadisc = True

                Dim modelCode As MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS
                ' Derives a description from the model code in the firmware version text; if the
                ' lookup does not report OK, the description stays empty.
                If MELDAREL.Device.NEO240EN.foGetNeoModelCodeFromApVer(pdd.versionFW.TrimEnd("*"c), modelCode)("state") = MELDAREL.Device.NEO240EN.NEO_RESULT.OK Then
                    If modelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE Or
                        modelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060_STAND_ALONE Then
                        pdd.description = "Standalone"
                    ElseIf modelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060 Or
                    modelCode = MELDAREL.Device.NEO240EN.NEO_DEVICE_MODELS.SYSTEM_CONTROLLER_8060 Then
                        pdd.description = "Controller"
                    Else
                        pdd.description = "Extension"
                    End If
                    ' A model name ending in "+" gets the "NEO+ " prefix; any other gets "NEO ".
                    If pdd.model.EndsWith("+") = True Then
                        pdd.description = "NEO+ " & pdd.description
                    Else
                        pdd.description = "NEO " & pdd.description
                    End If
                Else
                    pdd.description = String.Empty
                End If

                If fbCheckDeviceDiscovered(pdd) = True Then
                    ' Only MELDAREL results are checked against the range. An address that does not
                    ' parse is not filtered out.
                    If startingIpAddress IsNot Nothing Then

                        Dim remoteBaseIp As System.Net.IPAddress = Nothing
                        If System.Net.IPAddress.TryParse(pdd.ip, remoteBaseIp) Then

                            ' A device outside the range is skipped with no event; Continue For
                            ' moves on to the next result.
                            If fiCompareIpAddresses(startingIpAddress, remoteBaseIp) < 0 Or fiCompareIpAddresses(endingIpAddress, remoteBaseIp) > 0 Then
                                Continue For
                            End If

                        End If

                    End If

                    ' mutProcesaComando is Nothing once StopDiscover has run, so results from a
                    ' poll that ends after the stop are neither stored nor raised.
                    If mutProcesaComando IsNot Nothing Then
                        If Discovered.ContainsKey(pdd.mac) Then
                            ' sDISCOVERED_DEVICE is a structure, so the dictionary returns a copy
                            ' that must be written back. Setting ldadisc makes later discovery
                            ' replies for this MAC report the MELDAREL address. Devices seen only
                            ' through MELDAREL are not added to Discovered.
                            Dim tempDD As sDISCOVERED_DEVICE = Discovered(pdd.mac)
                            tempDD.ldadisc = True
                            tempDD.ip = pdd.ip
                            Discovered(pdd.mac) = tempDD
                        End If
                        ' MELDAREL results are raised on every poll, whether or not the MAC is
                        ' already in Discovered.
                        RaiseEvent addDiscovered(pdd)
                    End If
                End If

            Next
        End If

        ' The restart depends on Started, which StopDiscover clears first, so a poll ending after
        ' a stop does not start the timer again.
        If Started And tmrMeldarelDisc IsNot Nothing Then tmrMeldarelDisc.Start()

        Exit Sub

' Any error in the poll drops its remaining results; the timer is still restarted if discovery is
' running.
errorHandler:

        If Started And tmrMeldarelDisc IsNot Nothing Then tmrMeldarelDisc.Start()

    End Sub

    ''' <summary>
    ''' Called on a system thread when a local address changes; it rebuilds the discoverers with the
    ''' stored endpoints, so the same address or range is searched again.
    ''' </summary>
    Private Sub hAddressChangedCallback(ByVal sender As Object, ByVal e As EventArgs)
        If Started OrElse bResumeOnAddressChange Then
            StopDiscover()
            StartDiscover(startingIpAddress, endingIpAddress)
            ' With no usable interface left, the search starts again at the next address change.
            bResumeOnAddressChange = Not Started
        End If
    End Sub

#End Region ' FIN DE: FUNCIONES PRIVADAS

End Class

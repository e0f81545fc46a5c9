Imports System.Net

Partial Public Class clsDiscover

#Region " COMANDOS AL EQUIPO "

    ''' <summary>
    ''' Passes Data to every discoverer, which sends it to the broadcast address or to the one IP
    ''' searched.
    ''' </summary>
    Public Sub SendData(ByVal Data() As Byte)
        For Each nd As clsDiscoverer In Discoverers.Values
            nd.SendData(Data)
        Next
    End Sub

    ' Sent to the unit's address; the data starts with the unit's MAC, so only that unit acts.
    Private Const NEO240EN_COMMAND_SET_IDENTIFY As UShort = &H4944
    Private Const NEO240EN_COMMAND_SET_IP As UShort = &H4950
    Private Const NEO240EN_COMMAND_SET_FACTORY_RESET As UShort = &H4652

    Public Sub pIdentifyDevice(ByVal deviceMAC As String, ByVal deviceIP As String)
        pSendDeviceCommand(NEO240EN_COMMAND_SET_IDENTIFY, deviceMAC, deviceIP, New Byte() {})
    End Sub

    ''' <summary>
    ''' Data: the MAC, then the new address in network order.
    ''' </summary>
    Public Sub pChangeDeviceIP(ByVal deviceMAC As String, ByVal deviceIP As String, ByVal newIP As String)
        pSendDeviceCommand(NEO240EN_COMMAND_SET_IP, deviceMAC, deviceIP, IPAddress.Parse(newIP).GetAddressBytes)
    End Sub

    Public Sub pDiscoverFactoryReset(ByVal deviceMAC As String, ByVal deviceIP As String)
        pSendDeviceCommand(NEO240EN_COMMAND_SET_FACTORY_RESET, deviceMAC, deviceIP, New Byte() {})
    End Sub

    ''' <summary>
    ''' Sends through every discoverer; one whose interface cannot reach the unit is skipped.
    ''' </summary>
    Private Sub pSendDeviceCommand(ByVal command As UShort, ByVal deviceMAC As String, ByVal deviceIP As String, ByVal param() As Byte)

        Dim data As New List(Of Byte)
        For Each octet As String In deviceMAC.Split(":"c)
            data.Add(Convert.ToByte(octet, 16))
        Next
        data.AddRange(param)

        Dim bytesToSend As Byte() = convert_Command_To_NEO240EN_Protocol(command, UDP_SET, data.ToArray)
        Dim endpoint As New IPEndPoint(IPAddress.Parse(deviceIP), 60000)

        For Each nd As clsDiscoverer In Discoverers.Values
            Try
                nd.SendData(bytesToSend, endpoint)
            Catch ex As Exception
            End Try
        Next

    End Sub

#End Region

#Region " RESPUESTAS "

    ''' <summary>
    ''' Handler of every discoverer's evDataArrival, on that discoverer's receive thread. Takes the
    ''' datagram out of the discoverer's buffer before its next receive, and hands a whole reply with
    ''' a good checksum, from an address inside the searched range, to procesa_NEO240EN_Command,
    ''' cut to its header and data length.
    ''' </summary>
    Private Sub DataArrival(ByVal localIp As String, ByVal remoteIp As String, ByVal bytesTotal As Integer)

        Dim comando(bytesTotal - 1) As Byte
        Dim mutex As System.Threading.Mutex = mutDataArrival

        Try
            Discoverers(localIp).GetData(comando)

            ' A reply has an 8-byte header; bytes 0-1 are the data length.
            If bytesTotal < 8 Then Exit Sub
            Dim dLen As Integer = (comando(0) * 256) + comando(1)
            If bytesTotal < 8 + dLen OrElse Not check_NEO240EN_CheckSum(comando) Then Exit Sub
            ReDim Preserve comando(8 + dLen - 1)

            ' Same range check as the MELDAREL poll results in hTmrMeldarelDiscTick.
            If startingIpAddress IsNot Nothing Then
                Dim remoteBaseIp As IPAddress = Nothing
                If IPAddress.TryParse(remoteIp, remoteBaseIp) Then
                    If fiCompareIpAddresses(startingIpAddress, remoteBaseIp) < 0 Or fiCompareIpAddresses(endingIpAddress, remoteBaseIp) > 0 Then
                        Exit Sub
                    End If
                End If
            End If

            ' StopDiscover disposes the mutex and sets it to Nothing; a reply arriving then is dropped.
            If mutex Is Nothing OrElse Not mutex.WaitOne(cMUTEX_DATA_ARRIVAL_WAIT) Then Exit Sub
            Try
                procesa_NEO240EN_Command(localIp, comando, remoteIp)
            Finally
                mutex.ReleaseMutex()
            End Try

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Positive when ip2 comes after ip1, negative when it comes before, 0 when both are the same
    ''' IPv4 address.
    ''' </summary>
    Private Function fiCompareIpAddresses(ByVal ip1 As IPAddress, ByVal ip2 As IPAddress) As Integer

        Dim bIp1() As Byte = ip1.GetAddressBytes
        Dim bIp2() As Byte = ip2.GetAddressBytes

        For c As Integer = 0 To 3
            If bIp1(c) <> bIp2(c) Then Return CInt(bIp2(c)) - CInt(bIp1(c))
        Next

        Return 0

    End Function

#End Region

End Class

' Shared Friend relays that let code elsewhere in the assembly announce ZALROVIO device,
' ZALROVIO2, PAZC and audio-source changes by raising the class's shared events, so the sender
' needs no reference to the object that handles them. Each method passes its arguments to
' RaiseEvent unchanged and does no checking. All work happens in the attached handlers, and when
' none is attached a call does nothing. The request methods take their arrays ByRef so that a
' handler's answer can reach the caller.
Partial Public Class clsNEOcGUI

#Region "ZALROVIO-Module related events"
    Friend Shared Sub raiseZalrovioDevEditPrio(keyMic As String, prio As String)
        RaiseEvent evZalrovioDevEditPrio(keyMic, prio)
    End Sub

    Friend Shared Sub raiseZalrovioDevEditDesc(keyMic As String, desc As String)
        RaiseEvent evZalrovioDevEditDesc(keyMic, desc)
    End Sub

    Friend Shared Sub raiseZalrovioDevEditVolPA(keyMic As String, volPA As String)
        RaiseEvent evZalrovioDevEditVolPA(keyMic, volPA)
    End Sub

    Friend Shared Sub raiseZalrovioDevEditVolVA(keyMic As String, volVA As String)
        RaiseEvent evZalrovioDevEditVolVA(keyMic, volVA)
    End Sub

    Friend Shared Sub raiseZalrovioDevAdd(zalrovioDir As String, zalrovioModel As clsFormZalrovioMicsList.ZalrovioModel)
        RaiseEvent evZalrovioDevAdd(zalrovioDir, zalrovioModel)
    End Sub

    Friend Shared Sub raiseZalrovioDevDelete(keyMic As String)
        RaiseEvent evZalrovioDevDelete(keyMic)
    End Sub

    ''' <summary>
    ''' Callers read freeDirs after this returns; with no handler attached it keeps whatever the
    ''' caller put in it.
    ''' </summary>
    Friend Shared Sub raiseZalrovioDevRequestFreeZalrovioDirs(ByRef freeDirs() As String)
        RaiseEvent evZalrovioDevRequestFreeZalrovioDirs(freeDirs)
    End Sub

    ''' <summary>
    ''' The microphone table, bus mode, plug-and-play flag and network domain settings go out in one
    ''' event, so a handler receives the whole configuration at once.
    ''' </summary>
    Friend Shared Sub raiseZalrovio2SetConfig(zalrovioMics() As MELDAREL.Device.NEO240EN.sNEO240EN_ZALROVIO2_DEVICES_TABLE_INFO, zalrovioMode As MELDAREL.Device.NEO240EN.ZALROVIO_BUS_MODES, zalrovioPnP As Boolean, zalrovioNetDomainCfg As MELDAREL.Device.NEO240EN.stACSINET_CONFIG)
        RaiseEvent evZalrovio2SetConfig(zalrovioMics, zalrovioMode, zalrovioPnP, zalrovioNetDomainCfg)
    End Sub

    Friend Shared Sub raiseZalrovio2DevDelete(addr As Byte)
        RaiseEvent evZalrovio2DevDelete(addr)
    End Sub
    Friend Shared Sub raiseZALROVIONetDeviceLocking([lock] As Boolean, ids() As Integer, uids() As String)
        RaiseEvent evZALROVIONetDeviceLocking([lock], ids, uids)
    End Sub

#End Region

#Region "PAZC-Module related events"
    ''' <summary>
    ''' waitTxT is handed on as given, for the handler to use while the refresh runs.
    ''' </summary>
    Friend Shared Sub raisePAZCDevsStartRefresh(waitTxT As String)
        RaiseEvent evPAZCDevsStartRefresh(waitTxT)
    End Sub

    Friend Shared Sub raisePAZCDevsStopRefresh()
        RaiseEvent evPAZCDevsStopRefresh()
    End Sub

    ''' <summary>
    ''' As with the free ZALROVIO directories, the array comes back unchanged when no handler is
    ''' attached.
    ''' </summary>
    Friend Shared Sub raisePAZCrequestFreeAddresses(ByRef freeAddresses() As String)
        RaiseEvent evPAZCrequestFreeAddresses(freeAddresses)
    End Sub

    Friend Shared Sub raisePAZCrequestZones(ByRef zones() As String)
        RaiseEvent evPAZCrequestZones(zones)
    End Sub

    ''' <summary>
    ''' Both adding and editing go through this one event, told apart only by the add flag.
    ''' </summary>
    Friend Shared Sub raisePAZCconfig(addr As String, zone As String, desc As String, add As Boolean)
        RaiseEvent evPAZCconfig(addr, zone, desc, add)
    End Sub

#End Region

    Friend Shared Sub raiseAudioSourceEditNameDesc(id As String, name As String, desc As String)
        RaiseEvent evAudioSourceEditNameDesc(id, name, desc)
    End Sub

End Class

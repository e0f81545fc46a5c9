' Raises shared events for zone edits, zone-group refreshes and configuration, and Zalrovio device
' button zones, passing each argument through unchanged. Each Friend Shared method wraps one
' RaiseEvent, so code in the same assembly can notify subscribers without an instance. Handlers
' run synchronously on the caller's thread in subscription order, and if none are attached the
' call does nothing.
Imports log4net
Imports MELDAREL.Device

Partial Public Class clsNEOcGUI

#Region "events"

#Region "zone routing events"

    Friend Shared Sub raiseZoneEditNameDesc(ByVal id As String, ByVal name As String, ByVal desc As String)
        RaiseEvent evZoneEditNameDesc(id, name, desc)
    End Sub

    Friend Shared Sub raiseZoneEditDisarm(ByVal id As String, ByVal dis As String)
        RaiseEvent evZoneEditDisarm(id, dis)
    End Sub

    Friend Shared Sub raiseZoneEditVolume(ByVal id As String, ByVal vol As String)
        RaiseEvent evZoneEditVolume(id, vol)
    End Sub

    Friend Shared Sub raiseZoneEditVolumeVA(ByVal id As String, ByVal enable As Boolean, ByVal vol As String)
        RaiseEvent evZoneEditVolumeVA(id, enable, vol)
    End Sub

    Friend Shared Sub raiseZoneEditRouting(ByVal id As String, ByVal source As String)
        RaiseEvent evZoneEditRouting(id, source)
    End Sub

    ''' <summary>
    ''' The ids array is passed as the same object, not a copy, so a handler that changes its
    ''' elements also changes the caller's array.
    ''' </summary>
    Friend Shared Sub raiseMultiZoneEditRouting(ByVal ids() As String, ByVal source As String)
        RaiseEvent evMultiZoneEditRouting(ids, source)
    End Sub

    Friend Shared Sub raiseZoneEditChannels(ByVal id As String, ByVal chs() As String)
        RaiseEvent evZoneEditChannels(id, chs)
    End Sub

    Friend Shared Sub raiseZoneEditOverrides(ByVal id As String, ByVal ovs() As String)
        RaiseEvent evZoneEditOverrides(id, ovs)
    End Sub

    Friend Shared Sub raiseZoneEditMute(ByVal id As String, ByVal mute As Boolean)
        RaiseEvent evZoneEditMute(id, mute)
    End Sub

    Friend Shared Sub raiseZoneEditMultiMute(ByVal ids() As String, ByVal mute As Boolean)
        RaiseEvent evZoneEditMultiMute(ids, mute)
    End Sub


    Friend Shared Sub raiseZoneGroupsStartRefresh(ByVal waitTxT As String)
        RaiseEvent evZoneGroupsStartRefresh(waitTxT)
    End Sub

    Friend Shared Sub raiseZoneGroupsStopRefresh()
        RaiseEvent evZoneGroupsStopRefresh()
    End Sub

    ''' <summary>
    ''' When justCheck is omitted it defaults to False, and it is forwarded to handlers as is.
    ''' </summary>
    Friend Shared Sub raiseZoneGroupsSetConfig(ByVal zoneGroups() As NEO240EN.stGROUP_CONFIG, Optional ByVal justCheck As Boolean = False)
        RaiseEvent evZoneGroupsSetConfig(zoneGroups, justCheck)
    End Sub
#End Region

#Region "zalrovio routing events"

    Friend Shared Sub raiseZalrovioDevsStartRefresh(ByVal waitTxT As String)
        RaiseEvent evZalrovioDevsStartRefresh(waitTxT)
    End Sub

    Friend Shared Sub raiseZalrovioDevsStopRefresh()
        RaiseEvent evZalrovioDevsStopRefresh()
    End Sub

    ''' <summary>
    ''' Handlers run before RaiseEvent returns, so any items they add to the sysZones and
    ''' buttonZones collections are already there when this method returns to its caller.
    ''' </summary>
    Friend Shared Sub raiseZalrovioDevRequestButtonZones(ByVal keyMic As String, ByVal idButton As String, ByRef sysZones As Collection, ByRef buttonZones As Collection)
        RaiseEvent evZalrovioDevRequestButtonZones(keyMic, idButton, sysZones, buttonZones)
    End Sub

    Friend Shared Sub raiseZalrovioDevEditButtonZones(ByVal keyMic As String, ByVal idbutton As String, ByVal buttonZones() As String)
        RaiseEvent evZalrovioDevEditButtonZones(keyMic, idbutton, buttonZones)
    End Sub

#End Region

#End Region

End Class

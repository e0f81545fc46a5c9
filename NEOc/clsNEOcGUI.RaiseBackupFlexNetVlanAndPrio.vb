' Lets code in the same assembly fire the class's shared GUI events, each Friend Shared wrapper
' passing its arguments unchanged to the event with the matching name. Because the subs are
' Shared, the events they raise are class-level, so every attached handler hears each call
' whatever instance it came from. Callers own the ordering: each start/stop refresh pair is two
' separate events, and nothing here links them.
Imports L4ToGrpcClient
Imports FireBase

Partial Public Class clsNEOcGUI

    ''' <summary>
    ''' Neither address is checked, so empty strings or Nothing reach the handlers as given.
    ''' </summary>
    Friend Shared Sub raiseMasterBackupEditValues(enable As Boolean, masterIp As String, backupIp As String)
        RaiseEvent evMasterBackupEditValues(enable, masterIp, backupIp)
    End Sub

    ''' <summary>
    ''' Pairs with raiseFlexNetStopRefresh, but no state records a pending start, so repeated starts
    ''' raise repeated events.
    ''' </summary>
    Friend Shared Sub raiseFlexNetStartRefresh(waitTxt As String)
        RaiseEvent evFlexNetStartRefresh(waitTxt)
    End Sub

    Friend Shared Sub raiseFlexNetStopRefresh()
        RaiseEvent evFlexNetStopRefresh()
    End Sub

    Friend Shared Sub raiseVLANEditValue(data As String, audio As String, onDevice As Boolean)
        RaiseEvent evVLANEditValue(data, audio, onDevice)
    End Sub

    Friend Shared Sub raiseNeoEnableSubnetBroadcastMode(val As Boolean)
        RaiseEvent evNeoEnableSubnetBroadcastMode(val)
    End Sub

    Friend Shared Sub raiseNeoEnablePortXAudioOnEMGEdit(val As String)
        RaiseEvent evNeoEnablePortXAudioOnEMGEdit(val)
    End Sub

    Friend Shared Sub raiseNeoEnablePortXDataOnEMGEdit(val As String)
        RaiseEvent evNeoEnablePortXDataOnEMGEdit(val)
    End Sub

    Friend Shared Sub raiseSetNeoECIGeneralEntryPoint(val As String)
        RaiseEvent evSetNeoECIGeneralEntryPoint(val)
    End Sub

    Friend Shared Sub raiseSetNeoStatusOutConfig(ncval As Boolean, modeval As String)
        RaiseEvent evSetNeoStatusOutConfig(ncval, modeval)
    End Sub

    Friend Shared Sub raiseSetNeoECIautoReset(val As Boolean)
        RaiseEvent evSetNeoECIautoReset(val)
    End Sub

    Friend Shared Sub raiseSetNeoECIqueueVAmsgs(val As Boolean)
        RaiseEvent evSetNeoECIqueueVAmsgs(val)
    End Sub

    Friend Shared Sub raiseSetNeoRecOutActiveHigh(val As Boolean)
        RaiseEvent evSetNeoRecOutActiveHigh(val)
    End Sub


    ''' <summary>
    ''' Same unchecked start/stop pairing as the FlexNet refresh, with raisePrioConfigStopRefresh.
    ''' </summary>
    Friend Shared Sub raisePrioConfigStartRefresh(waitTxt As String)
        RaiseEvent evPrioConfigStartRefresh(waitTxt)
    End Sub

    Friend Shared Sub raisePrioConfigStopRefresh()
        RaiseEvent evPrioConfigStopRefresh()
    End Sub

    ''' <summary>
    ''' The gain arrives as a Decimal, while raiseSetOutChPrioConfig passes its volume as a String.
    ''' </summary>
    Friend Shared Sub raiseSetInputPrioGain(devKey As String, prioVol As Decimal)
        RaiseEvent evSetInputPrioGain(devKey, prioVol)
    End Sub

    Friend Shared Sub raiseSetOutChPrioConfig(devkey As String, chOut As String, vol As String, ovMute As Boolean, ovVol As Boolean, offVol As Boolean)
        RaiseEvent evSetOutChPrioConfig(devkey, chOut, vol, ovMute, ovVol, offVol)
    End Sub
End Class

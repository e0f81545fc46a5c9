' Lets code in the same assembly send each GUI request through a Friend Shared sub that passes its
' arguments unchanged to the matching shared event, so callers need no clsNEOcGUI instance. The
' requests are grouped by panel: NEO info, access, PTT configuration, VA general configuration and
' advanced actions. Each panel has a start-refresh sub that passes wait text and a stop-refresh
' sub that takes no arguments.
Imports L4ToGrpcClient

Partial Public Class clsNEOcGUI

    '-------- NEO info

    Friend Shared Sub raiseLaunchFlexnetDiscover(startIP As String, endIP As String)
        ' If no handler is subscribed, RaiseEvent does nothing and raises no error.
        RaiseEvent evLaunchFlexnetDiscover(startIP, endIP)
    End Sub

    Friend Shared Sub raiseNeoInfoStartRefresh(waitTxt As String)
        ' Subscribed handlers run synchronously on the caller's thread before this sub returns.
        RaiseEvent evNeoInfoStartRefresh(waitTxt)
    End Sub

    Friend Shared Sub raiseNeoInfoStopRefresh()
        RaiseEvent evNeoinfoStopRefresh()
    End Sub

    Friend Shared Sub raiseResetNEOdevice(key As String)
        RaiseEvent evResetNEOdevice(key)
    End Sub

    Friend Shared Sub raiseECloudGetDeviceLink(key As String)
        RaiseEvent evECloudGetDeviceLink(key)
    End Sub


    '------ NEo Access 

    Friend Shared Sub raiseNeoAccessEditAccess(id As String, access As String)
        RaiseEvent evNeoAccessEditAccess(id, access)
    End Sub

    Friend Shared Sub raiseNeoAccessEditPin(id As String, pin As String)
        RaiseEvent evNeoAccessEditPin(id, pin)
    End Sub

    Friend Shared Sub raiseNeoAccessStartRefresh(waitTxt As String)
        RaiseEvent evNeoAccessStartRefresh(waitTxt)
    End Sub

    Friend Shared Sub raiseNeoAccessStopRefresh()
        RaiseEvent evNeoAccessStopRefresh()
    End Sub


    '------ NEo PTT Configuration 

    Friend Shared Sub raiseNeoPttConfigEditValue(id As String, value As String)
        RaiseEvent evNeoPttConfigEditValue(id, value)
    End Sub

    Friend Shared Sub raiseNeoPttConfigStartRefresh(waitTxt As String)
        RaiseEvent evNeoPttConfigStartRefresh(waitTxt)
    End Sub

    Friend Shared Sub raiseNeoPttConfigStopRefresh()
        RaiseEvent evNeoPttConfigStopRefresh()
    End Sub

    '------ NEO VA General Configuration

    Friend Shared Sub raiseVAConfigGeneralChange(id As String, action As String)
        RaiseEvent evVAConfigGeneralChange(id, action)
    End Sub

    Friend Shared Sub raiseVAConfigGeneralStartRefresh(waitTxt As String)
        RaiseEvent evVAConfigGeneralStartRefresh(waitTxt)
    End Sub

    Friend Shared Sub raiseVAConfigGeneralStopRefresh()
        RaiseEvent evVAConfigGeneralStopRefresh()
    End Sub


    ''' <summary>
    ''' The device key is passed after id, param and action, in that order.
    ''' </summary>
    Friend Shared Sub raiseNeoAdvancedDoAction(id As String, param As String, action As String, devKey As String)
        RaiseEvent evNeoAdvancedDoAction(id, param, action, devKey)
    End Sub
End Class

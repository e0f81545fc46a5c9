' Shared methods let GUI code in the assembly raise the class's shared events for project linking,
' preferences, equipment, logs and device discovery. Each method raises exactly one event and
' returns nothing, so with no handler attached a call has no effect.
Option Strict On





Partial Public Class clsNEOcGUI

    ' Events for the GUI

    Friend Shared Sub raiseUnlinkSystemFromProject()
        ' Because the events are Shared, handlers attach once for the class, and RaiseEvent runs
        ' them synchronously on the caller's thread.
        RaiseEvent evUnlinkSystemFromProject()
    End Sub

    Friend Shared Sub raiseImportPreferences()
        RaiseEvent evImportPreferences()
    End Sub

    Friend Shared Sub raiseExportPreferences()
        RaiseEvent evExportPreferences()
    End Sub

    ''' <summary>
    ''' Nothing is validated here, so handlers get whatever type, address and model strings the
    ''' caller supplies.
    ''' </summary>
    Friend Shared Sub raiseAddNewEquipment(ByVal type As String, ByVal addr As String, ByVal model As String)
        RaiseEvent evAddNewEquipment(type, addr, model)
    End Sub

    Friend Shared Sub raiseRemoveEquipment(key As String)
        RaiseEvent evRemoveEquipment(key)
    End Sub

    Friend Shared Sub raiseRequestLogNumDays(n As Integer, t As LOG.LogType, device As String, saveFile As Boolean, devKey As String)
        RaiseEvent evRequestLogNumDays(n, t, saveFile, devKey)
    End Sub

    Friend Shared Sub raiseRequestLogList(device As String, Optional key As String = "")
        RaiseEvent evRequestLogList(device, key)
    End Sub


    Friend Shared Sub raiseShowDiscoverWindow()
        RaiseEvent evDeviceDiscoverShowWindow()
    End Sub

    Friend Shared Sub raiseDeviceDiscoverStart()
        RaiseEvent evDeviceDiscoverStart()
    End Sub

    Friend Shared Sub raiseDeviceDiscoverStop()
        RaiseEvent evDeviceDiscoverStop()
    End Sub


    Friend Shared Sub raiseAddNewLiveEquipment(discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)
        RaiseEvent evAddNewLiveEquipment(discoveredDevice)
    End Sub

    Friend Shared Sub raiseImportSystemFromDevice(discoveredDevice As clsDiscover.sDISCOVERED_DEVICE)
        RaiseEvent evImportSystemFromDevice(discoveredDevice)
    End Sub


    ''' <summary>
    ''' This raises evAssignLiveEquipment, pairing the discovered device with the project device
    ''' named by projectDeviceKey.
    ''' </summary>
    Friend Shared Sub raiseConnectLiveEquipment(discoveredDevice As clsDiscover.sDISCOVERED_DEVICE, projectDeviceKey As String)
        RaiseEvent evAssignLiveEquipment(discoveredDevice, projectDeviceKey)
    End Sub

    Friend Shared Sub raiseIdentifyDevice(deviceMAC As String, deviceIP As String)
        RaiseEvent evIdentifyDevice(deviceMAC, deviceIP)
    End Sub


    ''' <summary>
    ''' Handlers get the MAC, the current IP and the requested IP, in that order.
    ''' </summary>
    Friend Shared Sub raiseChangeDeviceIP(deviceMAC As String, deviceIP As String, newIP As String)
        RaiseEvent evChangeDeviceIP(deviceMAC, deviceIP, newIP)
    End Sub

    Friend Shared Sub raiseDiscoverFactoryReset(deviceMAC As String, deviceIP As String)
        RaiseEvent evDiscoverFactoryReset(deviceMAC, deviceIP)
    End Sub


    ''' <summary>
    ''' Unlike identify and factory reset, this passes only an IP address and no MAC.
    ''' </summary>
    Friend Shared Sub raiseUnlinkExtension(deviceIP As String)
        RaiseEvent evUnlinkExtension(deviceIP)
    End Sub


End Class

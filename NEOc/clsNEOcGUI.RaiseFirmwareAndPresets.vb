' Shared methods that pass requests from the GUI (unassigning live equipment, network discovery,
' firmware progress and actions, preset management) to whatever code subscribes to the matching
' shared events. Each method forwards its arguments unchanged to exactly one event and keeps no
' state, so with no subscriber a call does nothing.
Partial Public Class clsNEOcGUI


#Region "Events from GUI to offline/online"
  ''' <summary>
  ''' The event raised is evUnassignLiveEquipment, so handlers must subscribe to that name.
  ''' </summary>
  Friend Shared Sub raiseDisconnectLiveEquipment(ByVal projectDeviceKey As String)
    RaiseEvent evUnassignLiveEquipment(projectDeviceKey)
  End Sub


  ''' <summary>
  ''' Both addresses go out as raw strings and nothing here checks them.
  ''' </summary>
  Friend Shared Sub raiseDiscoverFromHereToThere(startIp As String, endIp As String)
    RaiseEvent evDiscoverFromHereToThere(startIp, endIp)
  End Sub


  Friend Shared Sub raiseDiscoverThis(ip As String)
    RaiseEvent evDiscoverThis(ip)
  End Sub


  Friend Shared Sub raiseDiscoverAll()
    RaiseEvent evDiscoverAll()
  End Sub


  ''' <summary>
  ''' These four events carry no data, so handlers must already know which device is being updated.
  ''' </summary>
  Friend Shared Sub raiseDeviceFirmwareStart()
    RaiseEvent evDeviceFirmwareStart()
  End Sub


  Friend Shared Sub raiseDeviceFirmwareStop()
    RaiseEvent evDeviceFirmwareStop()
  End Sub


  Friend Shared Sub raiseDeviceFirmwareUpdateOk()
    RaiseEvent evDeviceFirmwareUpdateOk()
  End Sub


  Friend Shared Sub raiseDeviceFirmwareUpdateKo()
    RaiseEvent evDeviceFirmwareUpdateKo()
  End Sub


  ''' <summary>
  ''' All four values reach handlers unchanged.
  ''' </summary>
  Friend Shared Sub raiseFirmwareActionRequest(devFwType As clsFormFirmware.FirmwareDevices,
                                               action As clsFormFirmware.FirmwareAction,
                                               dirs As String(),
                                               path As String)

    RaiseEvent evDeviceFirmwareActionRequest(devFwType, action, dirs, path)

  End Sub


  Friend Shared Sub raiseRequestPresetList()
    RaiseEvent evRequestPresetList()
  End Sub


  ''' <summary>
  ''' Omitting target sends the SYSCTRL_TARGET value 0; the SByte id allows only -128 to 127.
  ''' </summary>
  Friend Shared Sub raiseLoadPreset(id As SByte, Optional target As Sys.SYSCTRL_TARGET = 0)
    RaiseEvent evLoadPreset(id, target)
  End Sub


  Friend Shared Sub raiseAddPreset(name As String, desc As String, Optional target As Sys.SYSCTRL_TARGET = 0)
    RaiseEvent evAddPreset(name, desc, target)
  End Sub


  Friend Shared Sub raiseReplacePreset(id As SByte, name As String, desc As String, Optional target As Sys.SYSCTRL_TARGET = 0)
    RaiseEvent evReplacePreset(id, name, desc, target)
  End Sub


  Friend Shared Sub raiseDeletePreset(id As SByte, Optional target As Sys.SYSCTRL_TARGET = 0)
    RaiseEvent evDeletePreset(id, target)
  End Sub


  Friend Shared Sub raiseExportPresetToFile(id As SByte, Optional target As Sys.SYSCTRL_TARGET = 0)
    RaiseEvent evExportPresetToFile(id, target)
  End Sub


  ''' <summary>
  ''' No id is passed, so handlers must pick the preset slot themselves.
  ''' </summary>
  Friend Shared Sub raiseImportPresetFromFile(Optional target As Sys.SYSCTRL_TARGET = 0)
    RaiseEvent evImportPresetFromFile(target)
  End Sub


  Friend Shared Sub raiseStopPresetListRefresh()
    RaiseEvent evStopPresetListRefresh()
  End Sub
#End Region


End Class

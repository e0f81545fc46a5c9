
' Gives forms and other GUI code Shared entry points that raise the class's Shared events, so
' whatever subscribes to clsNEOcGUI handles preferences, help, update checks and channel edits
' without the caller holding a reference to it. Each sub forwards its arguments unchanged to one
' event in a single RaiseEvent call, so every attached handler runs synchronously before the sub
' returns. The Request subs take ByRef Collections or integers as output slots: the caller passes
' variables in and reads them after the call, once handlers have had their chance to assign them.
' No state is kept here. Handlers must be attached before a sub is called, because RaiseEvent with
' no handlers does nothing.
Partial Public Class clsNEOcGUI
    '---------------------------------------------------------------------------------------------------
    '######### EVENTS ##########
    '---------------------------------------------------------------------------------------------------
    '###########################################
    '#### PREFERENCES
    '###########################################

    Friend Shared Sub raisePrefsAddContactInfo(ByVal name As String, ByVal comp As String, ByVal addr As String, ByVal email As String, ByVal tel As String)
        RaiseEvent evPrefsAddContactInfo(name, comp, addr, email, tel)
    End Sub
    Friend Shared Sub raisePrefsEditContactInfo(ByVal currentName As String, ByVal name As String, ByVal comp As String, ByVal addr As String, ByVal email As String, ByVal tel As String)
        ' currentName and name are passed as separate arguments, so a handler receives both values
        ' even when the edit changes the name.
        RaiseEvent evPrefsEditContactInfo(currentName, name, comp, addr, email, tel)
    End Sub
    Friend Shared Sub raisePrefsDeleteContactInfo(ByVal name As String)
        RaiseEvent evPrefsDeleteContactInfo(name)
    End Sub

    '###########################################
    '#### HELP
    '###########################################

    Friend Shared Sub raiseShowHelp()
        RaiseEvent evShowHelp()
    End Sub
    '###########################################
    '#### CHECK UPDATE
    '###########################################
    Friend Shared Sub raiseCheckUpdate()
        RaiseEvent evCheckUpdate()
    End Sub

    '###########################################
    '#### ZONES :Get Min/Max Gain
    '###########################################

    Friend Shared Sub raiseRequestMinMaxGain(ByVal itemType As clsFormZoneList.ItemTypeToShow, ByRef minGain As Integer, ByRef maxGain As Integer)
        ' minGain and maxGain come back exactly as the caller passed them unless a handler assigns
        ' them, so callers should seed them with usable defaults. If several handlers assign them,
        ' the last assignment is the one the caller sees.
        RaiseEvent evRequestMinMaxGain(itemType, minGain, maxGain)
    End Sub


    '###########################################
    '#### ZONES : Get Zone Output Channels and Overrides
    '###########################################

    Friend Shared Sub raiseRequestZoneOutputChannels(ByVal id As String, ByRef chs As Collection, ByRef chsZone As Collection)
        ' Both collections travel through the same raise, so one handler can fill them together
        ' for the same id. A caller that passes Nothing gets Nothing back unless a handler
        ' replaces it.
        RaiseEvent evRequestZoneOutputChannels(id, chs, chsZone)
    End Sub

    Friend Shared Sub raiseRequestZoneOutputOverrides(ByVal id As String, ByRef ovs As Collection, ByRef ovsZone As Collection)
        RaiseEvent evRequestZoneOutputOverrides(id, ovs, ovsZone)
    End Sub

    '###########################################
    '#### AUDIO INPUTS LIST
    '###########################################

    Friend Shared Sub raiseRequestAvailableAudioInputs(ByRef outs As Collection)
        RaiseEvent evRequestAvailableAudioInputs(outs)
    End Sub


    '###########################################
    '#### MULTI MUTE AND MUTES MANAGER
    '###########################################

    Friend Shared Sub raiseRequestAvailableSpareChannels(ByVal chId As String, ByVal devKey As String, ByRef sprs As Collection)
        ' chId and devKey are both handed to the handler with the request, and sprs is returned
        ' through the caller's variable, as in the other Request subs.
        RaiseEvent evRequestAvailableSpareChannels(chId, devKey, sprs)
    End Sub

    '###########################################
    '#### EQ
    '###########################################

    Friend Shared Sub raiseRequestChEqBands(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByRef eqBands As Collection)
        RaiseEvent evRequestChEqBands(id, chType, eqBands)
    End Sub

    '###########################################
    '#### SET EQ
    '###########################################

    Friend Shared Sub raiseSetChEqBands(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal eqBands As Collection)
        ' Unlike raiseRequestChEqBands, eqBands is ByVal here. Handlers get the same Collection
        ' object and can read or change its items, but they cannot swap in a new collection for
        ' the caller's variable.
        RaiseEvent evSetChEqBands(id, chType, eqBands)
    End Sub


    '###########################################
    '#### EDIT NAME AND DESCRIPTION
    '###########################################

    Friend Shared Sub raiseChEditNameDesc(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal name As String, ByVal desc As String)
        RaiseEvent evChEditNameDesc(id, chType, name, desc)
    End Sub

    '###########################################
    '#### EDIT VOLUME
    '###########################################

    Friend Shared Sub raiseChEditVolume(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal vol As String)
        ' The volume travels as a String, so any numeric conversion and range check is left to the
        ' handler.
        RaiseEvent evChEditVolume(id, chType, vol)
    End Sub

    '###########################################
    '#### EDIT OUTPUT VOLUME
    '###########################################

    Friend Shared Sub raiseChEditOutputVolume(ByVal id As String, ByVal vol As String)
        ' No chType is passed here, so handlers get only the id and the volume string.
        RaiseEvent evChEditOutputVolume(id, vol)
    End Sub

    '###########################################
    '#### EDIT VOLUME VA
    '###########################################

    Friend Shared Sub raiseChEditVolumeVA(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal enable As Boolean, ByVal vol As String)
        ' enable and vol arrive in one event, so a handler sees the on/off state and the level
        ' together rather than in two separate raises.
        RaiseEvent evChEditVolumeVA(id, chType, enable, vol)
    End Sub


    '###########################################
    '#### EDIT MUTE
    '###########################################

    Friend Shared Sub raiseChEditMute(ByVal id As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal mute As String)
        RaiseEvent evChEditMute(id, chType, mute)
    End Sub

    '###########################################
    '#### EDIT MULTI MUTE
    '###########################################

    Friend Shared Sub raiseChEditMultiMute(ByVal ids() As String, ByVal chType As clsFormZoneList.ItemTypeToShow, ByVal mute As String)
        ' Every id in the array shares one chType and one mute value. An empty array still raises
        ' the event once.
        RaiseEvent evChEditMultiMute(ids, chType, mute)
    End Sub


End Class

' Partial class of Shared raiser methods that fire the Shared events for the advanced-settings,
' serial-port and preferences screens, each forwarding its arguments unchanged to the matching
' event. Because both raisers and events are Shared, subscribers attach at class level without any
' instance.
Partial Public Class clsNEOcGUI

    'Neo Advanced
    ''' <summary>
    ''' Raisers are Friend so only this assembly can fire these events, while any code may
    ''' subscribe. RaiseEvent with no handlers attached does nothing, so callers need no null
    ''' check.
    ''' </summary>
    Friend Shared Sub raiseNeoAdvancedEditParameter(ByVal id As String, ByVal value As String, ByVal devkey As String)
        ' Arguments are forwarded positionally, so handlers receive id, value and devkey in
        ' exactly this order.
        RaiseEvent evNeoAdvancedEditParameter(id, value, devkey)
    End Sub
    Friend Shared Sub raiseNeoAdvancedStartRefresh(ByVal waitTxt As String)
        ' No flag records whether a refresh is running, so Start and Stop are raised even if
        ' unpaired.
        RaiseEvent evNeoAdvancedStartRefresh(waitTxt)
    End Sub
    Friend Shared Sub raiseNeoAdvancedStopRefresh()
        RaiseEvent evNeoAdvancedStopRefresh()
    End Sub

    'Neo Serial Ports
    Friend Shared Sub raiseNeoSerialPortsDoAction(ByVal id As String, ByVal param As String, ByVal action As String, ByVal devKey As String)
        RaiseEvent evNeoSerialPortsDoAction(id, param, action, devKey)
    End Sub
    Friend Shared Sub raiseNeoSerialPortsEditParameter(ByVal portVA As Boolean, ByVal serialMode As String, ByVal baud_rate As String, ByVal parity As String, ByVal stopBits As String)
        ' Only portVA is typed; every other serial setting stays an unparsed string, leaving
        ' conversion and validation to handlers.
        RaiseEvent evNeoSerialPortsEditParameter(portVA, serialMode, baud_rate, parity, stopBits)
    End Sub

    Friend Shared Sub raiseNeoSerialPortsStartRefresh(ByVal waitTxt As String)
        RaiseEvent evNeoSerialPortsStartRefresh(waitTxt)
    End Sub
    Friend Shared Sub raiseNeoSerialPortsStopRefresh()
        RaiseEvent evNeoSerialPortsStopRefresh()
    End Sub

    'Preferences'Languages
    Friend Shared Sub raisePrefsRequestLanguages()
        ' These request raisers take no arguments and return nothing, so any answer must reach the
        ' caller by another path.
        RaiseEvent evPrefsRequestLanguages()
    End Sub
    Friend Shared Sub raisePrefsRequestDateFormats()
        RaiseEvent evPrefsRequestDateFormats()
    End Sub
    Friend Shared Sub raisePrefsRequestUsers()
        RaiseEvent evPrefsRequestUsers()
    End Sub
    Friend Shared Sub raisePrefsRequestContactInfo()
        RaiseEvent evPrefsRequestContactInfo()
    End Sub
    Friend Shared Sub raisePrefsSetLanguage(ByVal lang As String)
        RaiseEvent evPrefsSetLanguage(lang)
    End Sub
    Friend Shared Sub raisePrefsSetDateFormat(ByVal df As String)
        RaiseEvent evPrefsSetDateFormat(df)
    End Sub
    Friend Shared Sub raisePrefsAddUser(ByVal name As String, ByVal profile As String, ByVal pass1 As String, ByVal pass2 As String)
        ' Both password entries are forwarded unchecked; comparing pass1 with pass2 is left to
        ' handlers.
        RaiseEvent evPrefsAddUser(name, profile, pass1, pass2)
    End Sub
    Friend Shared Sub raisePrefsEditUser(ByVal currentName As String, ByVal name As String, ByVal profile As String, ByVal pass1 As String, ByVal pass2 As String)
        ' currentName selects the existing user while name carries the new value, so a rename
        ' sends both.
        RaiseEvent evPrefsEditUser(currentName, name, profile, pass1, pass2)
    End Sub
    Friend Shared Sub raisePrefsDeleteUser(ByVal name As String)
        RaiseEvent evPrefsDeleteUser(name)
    End Sub

End Class

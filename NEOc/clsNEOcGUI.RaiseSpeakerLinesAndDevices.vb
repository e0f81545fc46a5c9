' Turns status-page, speaker-line, amplifier-channel and device-removal requests into Shared
' events, with one Friend Shared raise method per event. Each method passes its arguments to its
' event unchanged and in the same order, so a caller inside the assembly reaches every subscriber
' of the matching ev event. The StartRefresh methods carry a wait text, while the StopRefresh
' methods carry no arguments.
Partial Public Class clsNEOcGUI

    '***************************pagina stato****************************
    ''' <summary>
    ''' All events here are Shared, so a handler added with AddHandler keeps its owner alive until
    ''' RemoveHandler is called. RaiseEvent does nothing when no handler is attached. Handlers run
    ''' synchronously on the caller's thread in subscription order, so an exception in one stops the
    ''' rest and reaches the raise call.
    ''' </summary>
    Friend Shared Sub raiseStatusInputEditNCMode(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
        ' devKey and id are forwarded as given, with no check for Nothing or empty strings, so
        ' handlers must deal with those cases.
        RaiseEvent evStatusInputEditNCMode(devKey, id, enable)
    End Sub
    ''' <summary>
    ''' Only the start call takes waitTxt, so handlers that show the text have no stop-side value to
    ''' clear it with.
    ''' </summary>
    Friend Shared Sub raiseStatusInputsStartRefresh(ByVal waitTxt As String)
        RaiseEvent evStatusInputsStartRefresh(waitTxt)
    End Sub
    Friend Shared Sub raiseStatusInputsStopRefresh()
        RaiseEvent evStatusInputsStopRefresh()
    End Sub
    Friend Shared Sub raiseSpeakerLinesStartRefresh(ByVal waitTxt As String)
        RaiseEvent evSpeakerLinesStartRefresh(waitTxt)
    End Sub
    Friend Shared Sub raiseSpeakerLinesStopRefresh()
        RaiseEvent evSpeakerLinesStopRefresh()
    End Sub
    Friend Shared Sub raiseSpeakerLineChangeEOL(ByVal devKey As String, ByVal id As String, ByVal eolSup As String)
        RaiseEvent evSpeakerLineChangeEOL(devKey, id, eolSup)
    End Sub
    ''' <summary>
    ''' param is a Byte, so callers can pass only 0 to 255, and imp stays a string.
    ''' </summary>
    Friend Shared Sub raiseSpeakerLineChangeNomImp(ByVal devKey As String, ByVal id As String, ByVal imp As String, ByVal param As Byte)
        RaiseEvent evSpeakerLineChangeNomImp(devKey, id, imp, param)
    End Sub
    Friend Shared Sub raiseSpeakerLineEnableImpSup(ByVal devKey As String, ByVal id As String, ByVal impSup As String)
        RaiseEvent evSpeakerLineEnableImpSup(devKey, id, impSup)
    End Sub
    Friend Shared Sub raiseSpeakerLineEnableImpSupProt(ByVal devKey As String, ByVal id As String, ByVal prot As Boolean)
        RaiseEvent evSpeakerLineEnableImpSupProt(devKey, id, prot)
    End Sub
    Friend Shared Sub raiseChOutEnableAmpChSup(ByVal devKey As String, ByVal id As String, ByVal val As Boolean)
        RaiseEvent evChOutEnableAmpChSup(devKey, id, val)
    End Sub
    ''' <summary>
    ''' ids is an array and so a reference type, which means handlers receive the caller's own array
    ''' instead of a copy.
    ''' </summary>
    Friend Shared Sub raiseCalibrateSpeakerLinesImpedance(ByVal devKey As String, ByVal ids As String())
        RaiseEvent evCalibrateSpeakerLinesImpedance(devKey, ids)
    End Sub
    ''' <summary>
    ''' lowerZtol and upperZtol are UShort values from 0 to 65535, and they are forwarded without
    ''' being compared to each other.
    ''' </summary>
    Friend Shared Sub raiseSpeakerLinesImpedanceTolerance(ByVal devKey As String, ByVal lowerZtol As UShort, ByVal upperZtol As UShort)
        RaiseEvent evSpeakerLinesImpedanceTolerance(devKey, lowerZtol, upperZtol)
    End Sub

    Friend Shared Sub raiseNeoInfoEditPlace(ByVal key As String, ByVal place As String)
        RaiseEvent evNeoInfoEditPlace(key, place)
    End Sub
    ''' <summary>
    ''' flexnetIds is passed as the caller's array reference, the same as in
    ''' raiseUnlinkNEOextensions.
    ''' </summary>
    Friend Shared Sub raiseRemoveNEOextensions(ByVal flexnetIds As String())
        RaiseEvent evRemoveNEOextensions(flexnetIds)
    End Sub
    Friend Shared Sub raiseRemoveNEOmaster(ByVal key As String)
        RaiseEvent evRemoveNEOmaster(key)
    End Sub
    Friend Shared Sub raiseUnlinkNEOextensions(ByVal flexnetIds As String())
        RaiseEvent evUnlinkNEOextensions(flexnetIds)
    End Sub
End Class

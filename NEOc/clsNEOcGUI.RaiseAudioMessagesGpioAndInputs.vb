

' Gives GUI code in this assembly shared entry points that re-raise each user action on audio
' sources, audio messages, GPIOs and status inputs as the matching class-level event, passing
' every argument through unchanged. Because the methods and events are Shared, callers need no
' instance, and RaiseEvent runs the attached handlers synchronously, doing nothing when none are
' attached.
Partial Public Class clsNEOcGUI

#Region "GUI Events (wiht GUI use RAISE for this links)"

    ''' <summary>
    ''' Id and volume stay strings here with no parsing or range check, so any validation is up to
    ''' the handlers.
    ''' </summary>
    Friend Shared Sub raiseAudioSourceEditVolume(ByVal id As String, ByVal vol As String)
        RaiseEvent evAudioSourceEditVolume(id, vol)
    End Sub

    Friend Shared Sub raiseAudioSourceEditMute(ByVal id As String, ByVal mute As String)
        RaiseEvent evAudioSourceEditMute(id, mute)
    End Sub

    ''' <summary>
    ''' The file array and target are forwarded as given, so an empty array or Nothing reaches the
    ''' handlers unchanged.
    ''' </summary>
    Friend Shared Sub raiseAudioMsgUploadList(ByVal files As String(), ByVal target As Sys.SYSCTRL_TARGET)
        RaiseEvent evAudioMsgUploadList(files, target)
    End Sub

    ''' <summary>
    ''' Both arrays are forwarded without a length check, so pairing each uid with a target is left
    ''' to the handlers.
    ''' </summary>
    Friend Shared Sub raiseAudioMsgAbortList(ByVal uids As UInt32(), ByVal target As Sys.SYSCTRL_TARGET())
        RaiseEvent evAudioMsgAbortList(uids, target)
    End Sub

    Friend Shared Sub raiseAudioMsgRetryList(ByVal uids As UInt32(), ByVal target As Sys.SYSCTRL_TARGET())
        RaiseEvent evAudioMsgRetryList(uids, target)
    End Sub

    ''' <summary>
    ''' The flags, the single target and both arrays are raised together, and which combination
    ''' selects what to clear is decided only by the handlers.
    ''' </summary>
    Friend Shared Sub raiseAudioMsgClearFromQueue(
            ByVal target As Sys.SYSCTRL_TARGET,
            ByVal cleanFailed As Boolean, ByVal cleanAborted As Boolean, ByVal cleanSucceded As Boolean,
            ByVal clrAll As Boolean,
            ByVal uids As UInt32(), ByVal targets As Sys.SYSCTRL_TARGET())
        RaiseEvent evAudioMsgClearFromQueue(
            target, cleanFailed, cleanAborted, cleanSucceded, clrAll,
            uids, targets)
    End Sub

    Friend Shared Sub raiseAudioMsgDownload(ByVal target As Sys.SYSCTRL_TARGET, ByVal path As String, ByVal id As String, ByVal name As String)
        RaiseEvent evAudioMsgDownload(target, path, id, name)
    End Sub

    ''' <summary>
    ''' Carries no data, so handlers decide what opening the uploader involves.
    ''' </summary>
    Friend Shared Sub raiseAudioMsgOpenUploader()
        RaiseEvent evAudioMsgOpenUploader()
    End Sub

    Friend Shared Sub raiseAudioMsgSetInfo(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String, ByVal name As String, ByVal desc As String)
        RaiseEvent evAudioMsgSetInfo(target, id, name, desc)
    End Sub

    Friend Shared Sub raiseAudioMsgDelete(ByVal target As Sys.SYSCTRL_TARGET, ByVal ids As String())
        RaiseEvent evAudioMsgDelete(target, ids)
    End Sub

    Friend Shared Sub raiseAudioMsgSetAsEVAC(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)
        RaiseEvent evAudioMsgSetAsEVAC(target, id)
    End Sub

    Friend Shared Sub raiseAudioMsgSetAsALERT(ByVal target As Sys.SYSCTRL_TARGET, ByVal id As String)
        RaiseEvent evAudioMsgSetAsALERT(target, id)
    End Sub


    Friend Shared Sub raiseGpioEditFunction(ByVal id As String, ByVal func As String)
        RaiseEvent evGpioEditFunction(id, func)
    End Sub


    ''' <summary>
    ''' Only the start call carries wait text, so matching each start with a stop rests with the
    ''' callers.
    ''' </summary>
    Friend Shared Sub raiseGpioStartRefresh(ByVal waitTxt As String)
        RaiseEvent evGpioStartRefresh(waitTxt)
    End Sub

    Friend Shared Sub raiseGpioStopRefresh()
        RaiseEvent evGpioStopRefresh()
    End Sub

    Friend Shared Sub raiseStatusInputEnable(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
        RaiseEvent evStatusInputEnable(devKey, id, enable)
    End Sub

    Friend Shared Sub raiseStatusInputEditFunction(ByVal devKey As String, ByVal id As String, ByVal enable As Boolean)
        RaiseEvent evStatusInputEditFunction(devKey, id, enable)
    End Sub


#End Region

End Class

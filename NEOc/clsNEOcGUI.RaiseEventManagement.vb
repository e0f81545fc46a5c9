' Wraps shared events for the preset and event editor so code in the assembly can notify listeners
' with one call per action, without needing an instance of the GUI class. Each method hands its
' arguments to the matching event unchanged and adds no logic, so any checks or conversions are
' left to the handlers. RaiseEvent runs the attached handlers synchronously on the calling thread,
' so a caller resumes only after every handler returns, and a raise with no handlers does nothing.
Imports System.Diagnostics.Eventing
Imports log4net



Partial Public Class clsNEOcGUI

    '--------------------------------------------------------------------------------------------------------------------------------
    '--- PRESET/EVENT EDITOR EVENTS
    '--------------------------------------------------------------------------------------------------------------------------------

#Region "PRESET/EVENT EDITOR EVENTS"

    ' Event Preset Manager Start Refresh

    Friend Shared Sub raiseStartPresetListRefresh(waitTxt As String)
        ' The wait text is only forwarded, and showing it is left to the handlers.
        RaiseEvent evStartPresetListRefresh(waitTxt)
    End Sub

    ' Event Management Start

    Friend Shared Sub raiseStartEventManagement(isVA As Boolean, waitTxt As String)
        ' The isVA flag is forwarded so that handlers can branch on it.
        RaiseEvent evStartEventManagement(isVA, waitTxt)
    End Sub

    ' Event Management Stop

    Public Shared Sub raiseStopEventManagement()
        ' This raiser is Public while the others are Friend, so code outside the assembly can also
        ' stop event management.
        RaiseEvent evStopEventManagement()
    End Sub

    ' Trigger Deletion

    Friend Shared Sub raiseDeleteTrigger(ids As String())
        ' The whole id array goes out in one raise, so handlers see a single batch deletion rather
        ' than one event per id.
        RaiseEvent evDeleteTrigger(ids)
    End Sub

    ' Trigger Addition

    Friend Shared Sub raiseAddTrigger(id As String, name As String, desc As String, type As String, arg1 As Object, arg2 As Object, arg3 As Object)
        ' The three Object arguments are untyped, and handlers must read them according to the
        ' type string that comes with them.
        RaiseEvent evAddTrigger(id, name, desc, type, arg1, arg2, arg3)
    End Sub

    ' Condition Addition 

    Friend Shared Sub raiseAddCondition(expr As String, name As String, desc As String)
        RaiseEvent evAddCondition(expr, name, desc)
    End Sub

    ' Condition Deletion

    Friend Shared Sub raiseDeleteCondition(ids As String())
        RaiseEvent evDeleteCondition(ids)
    End Sub

    ' Condition Expression

    Friend Shared Sub raiseConditionExpression(id As String, expr As String, name As String, desc As String)
        ' Carries the condition id along with the expression, unlike raiseAddCondition, which has
        ' no id.
        RaiseEvent evConditionExpression(id, expr, name, desc)
    End Sub

    ' Action Deletion

    Friend Shared Sub raiseDeleteAction(ids As String())
        RaiseEvent evDeleteAction(ids)
    End Sub

    ' Action Addition

    Friend Shared Sub raiseAddAction(id As String, name As String, desc As String, type As String, subtype As String, action As Object)
        RaiseEvent evAddAction(id, name, desc, type, subtype, action)
    End Sub

    ' Action Edit

    Friend Shared Sub raiseEditAction(id As String, type As String, subtype As String, action As Object)
        RaiseEvent evEditAction(id, type, subtype, action)
    End Sub

    ' Action Edit Apply

    Friend Shared Sub raiseEditActionApply(id As String, type As String, subtype As String, action As Object, args As Object())
        ' The args array is forwarded as an untyped array, so handlers must agree on its layout.
        RaiseEvent evEditActionApply(id, type, subtype, action, args)
    End Sub

    ' Event Deletion

    Friend Shared Sub raiseDeleteEvent(ids As String())
        RaiseEvent evDeleteEvent(ids)
    End Sub

    ' Event Addition

    Friend Shared Sub raiseAddEvent(id As String, name As String, desc As String, state As Boolean, priority As String, override As String, stackable As Boolean, timeout As String, isVA As Boolean, isEvac As Boolean, ev As Object)
        RaiseEvent evAddEvent(id, name, desc, state, priority, override, stackable, timeout, isVA, isEvac, ev)
    End Sub

    ' Event Enable/Disable

    Friend Shared Sub raiseEnableEvent(id As String, state As String)
        ' The state is a String here, while raiseEnableEvents below takes a Boolean, so callers
        ' must supply the form each event expects.
        RaiseEvent evEnableEvent(id, state)
    End Sub

    Friend Shared Sub raiseEnableEvents(ids As String(), state As Boolean)
        RaiseEvent evEnableEvents(ids, state)
    End Sub

    ' Event Edit Start

    Friend Shared Sub raiseEventEditStart(type As String, id As String, name As String, desc As String, state As Boolean, isVA As Boolean, isEvac As Boolean, priority As String, override As String, stackable As String, timeout As String, ev As Object)
        ' stackable is a String here but a Boolean in raiseAddEvent. isVA and isEvac also come
        ' before priority here, unlike in raiseAddEvent.
        RaiseEvent evEventEditStart(type, id, name, desc, state, isVA, isEvac, priority, override, stackable, timeout, ev)
    End Sub

    ' Event Edit Apply

    Friend Shared Sub raiseEventEditApply(id As String, type As String, ev As Object, args As Object())
        ' Works like raiseEditActionApply but for events, forwarding the args array unchanged.
        RaiseEvent evEventEditApply(id, type, ev, args)
    End Sub

#End Region

End Class

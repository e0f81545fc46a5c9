' Nested enumerations for the main form: project open or closed, active view, link state, LED
' state and extra status items.
Imports System.Threading
Imports log4net.Core


Partial Public Class clsFrmMain
    Inherits System.Windows.Forms.Form

    Public Enum MainFormStatus
        ProjectClosed = 0
        ProjectOpen = 1
    End Enum
    Public Enum MainFormView
        Equipment = 2
        PAVA = 3
    End Enum
    Public Enum MainFormLinkStatus
        Unlinked = 0
        LinkedAndDisconnected = 1
        LinkedAndConnected = 2
    End Enum
    ''' <summary>
    ''' A LedState variable that is never assigned holds 0, which is ledOff, not ledUndefined.
    ''' </summary>
    Public Enum LedState
        ledUndefined = -1
        ledOff = 0
        ledOn = 1
    End Enum

    Private Enum extraInfoItems
        msgStorage = 0
        msgUploadProgress = 1
    End Enum


End Class

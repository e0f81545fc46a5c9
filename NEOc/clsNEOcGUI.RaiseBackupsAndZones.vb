' Gives other code shared entry points that raise GUI request events for event export and import,
' factory reset, edit mode, project backup transfer, and zone editing and refresh. Each method
' only raises its matching shared event with the caller's arguments unchanged, so the work is done
' by whatever handlers are subscribed, and with no subscriber the call does nothing. Handlers run
' synchronously on the calling thread before the method returns.
Imports System.Data.SqlClient

Partial Public Class clsNEOcGUI

    Friend Shared Sub raiseExportEventsToFile()
        RaiseEvent evExportEventsToFile()
    End Sub

    Friend Shared Sub raiseImportEventsFromFile()
        RaiseEvent evImportEventsFromFile()
    End Sub

    Friend Shared Sub raiseEventsFactoryReset()
        RaiseEvent evEventsFactoryReset()
    End Sub

    Friend Shared Sub raiseEnterEventsEditMode()
        RaiseEvent evEnterEventsEditMode()
    End Sub

    Friend Shared Sub raiseExitEventsEditMode(confirmChanges As Boolean)
        RaiseEvent evExitEventsEditMode(confirmChanges)
    End Sub

    ''' <summary>
    ''' When sysSel is omitted, handlers receive ACTIVE_CONTROLLER; the download and remove calls
    ''' below use the same default.
    ''' </summary>
    Friend Shared Sub raiseUploadProjectBackup(Optional sysSel As Sys.SYSCTRL_SELECTION = Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        RaiseEvent evUploadProjectBackup(sysSel)
    End Sub

    Friend Shared Sub raiseDownloadProjectBackup(Optional sysSel As Sys.SYSCTRL_SELECTION = Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        RaiseEvent evDownloadProjectBackup(sysSel)
    End Sub

    Friend Shared Sub raiseRemoveUploadedProjectBackup(Optional sysSel As Sys.SYSCTRL_SELECTION = Sys.SYSCTRL_SELECTION.ACTIVE_CONTROLLER)
        RaiseEvent evRemoveUploadedProjectBackup(sysSel)
    End Sub

    ''' <summary>
    ''' waitTxt is forwarded as given, including Nothing or an empty string, with no check here.
    ''' </summary>
    Friend Shared Sub raiseStartZoneRefresh(waitTxt As String)
        RaiseEvent evStartZoneRefresh(waitTxt)
    End Sub

    ''' <summary>
    ''' Unlike the other raisers this one is Public, so code outside the assembly can raise the stop
    ''' event.
    ''' </summary>
    Public Shared Sub raiseStopZoneRefresh()
        RaiseEvent evStopZoneRefresh()
    End Sub

    Friend Shared Sub raiseAddZone()
        RaiseEvent evAddZone()
    End Sub

    Friend Shared Sub raiseAddNZones()
        RaiseEvent evAddNZones()
    End Sub

    Friend Shared Sub raiseDeleteZone(id As String)
        RaiseEvent evDeleteZone(id)
    End Sub

    ''' <summary>
    ''' The array reference itself is passed, so handlers see the caller's array, and an empty or
    ''' Nothing array is forwarded without checks.
    ''' </summary>
    Friend Shared Sub raiseDeleteZones(id() As String)
        RaiseEvent evDeleteZones(id)
    End Sub

    Friend Shared Sub raiseSetDefaultZoneConfig()
        RaiseEvent evSetDefaultZoneConfig()
    End Sub

    Friend Shared Sub raiseCopyVolsPAtoVA()
        RaiseEvent evCopyVolsPAtoVA()
    End Sub

    Friend Shared Sub raiseEnableAllVAvols()
        RaiseEvent evEnableAllVAvols()
    End Sub

    Friend Shared Sub raiseDisableAllVAvols()
        RaiseEvent evDisableAllVAvols()
    End Sub

End Class

' Shared wrappers let code elsewhere in the assembly raise the class's channel, Cobranet, AES67,
' screensaver and master/backup events without holding an instance. Each method hands its
' arguments unchanged and in the same order to a single RaiseEvent, so it adds no checks or
' conversion of its own. If no handler is attached, RaiseEvent does nothing and the call simply
' returns. Refresh notifications come as start/stop pairs, where only the start carries a wait
' text.
Imports System.IO.Directory
Imports System.IO

Imports System.Net.Sockets
Imports System.Linq
Imports System

Imports LOG

Imports FireBaseClient
Imports L4ToGrpcClient
Imports System.Drawing

Partial Public Class clsNEOcGUI

#Region "events"        'declaration of public events

#End Region

    Friend Shared Sub raiseChEditEq(id As String, chType As clsFormZoneList.ItemTypeToShow, eq As String)
        RaiseEvent evChEditEq(id, chType, eq)
    End Sub
    Friend Shared Sub raiseChInEditLSE(id As String, lse As String)
        RaiseEvent evChInEditLSE(id, lse)
    End Sub
    Friend Shared Sub raiseChOutEditLoudness(id As String, loud As String)
        RaiseEvent evChOutEditLoudness(id, loud)
    End Sub
    Friend Shared Sub raiseChOutEditSetAsSpareChannel(chId As String, enable As Boolean, devkey As String)
        RaiseEvent evChOutEditSetAsSpareChannel(chId, enable, devkey)
    End Sub
    Friend Shared Sub raiseChOutEditSpareChannel(chId As String, spareChId As String, devkey As String)
        RaiseEvent evChOutEditSpareChannel(chId, spareChId, devkey)
    End Sub
    ''' <summary>
    ''' The wait text is forwarded as given; this and the matching stop raiser below carry no other
    ''' state between them.
    ''' </summary>
    Friend Shared Sub raiseCobranetStartRefresh(waitTxt As String)
        RaiseEvent evCobranetStartRefresh(waitTxt)
    End Sub
    Friend Shared Sub raiseCobranetStopRefresh()
        RaiseEvent evCobranetStopRefresh()
    End Sub
    Friend Shared Sub raiseCobranetAddSource(name As String, desc As String, bundle As String, channel As String, ipAddr As String, port As String)
        RaiseEvent evCobranetAddSource(name, desc, bundle, channel, ipAddr, port)
    End Sub
    Friend Shared Sub raiseCobranetRemoveSource(id As String)
        RaiseEvent evCobranetRemoveSource(id)
    End Sub
    Friend Shared Sub raiseCobranetEditSource(id As String, bundle As String, channel As String, fastLink As Boolean)
        RaiseEvent evCobranetEditSource(id, bundle, channel, fastLink)
    End Sub
    ''' <summary>
    ''' streamInfo is passed ByRef to the event, so whatever it holds after the handlers run is what
    ''' the caller reads back.
    ''' </summary>
    Friend Shared Sub raiseGetAES67StreamInfo(streamId As String, ByRef streamInfo As String)
        RaiseEvent evGetAES67StreamInfo(streamId, streamInfo)
    End Sub
    ''' <summary>
    ''' sourceEnable is an array and is passed by reference, so handlers see the caller's array
    ''' itself, not a copy.
    ''' </summary>
    Friend Shared Sub raiseCobranetEditBroadcastValue(devKey As String, enable As String, bundle As String, privMode As String, sourceEnable() As String, audioEncrypt As String, SapAnnounce As String)
        RaiseEvent evCobranetEditBroadcastValue(devKey, enable, bundle, privMode, sourceEnable, audioEncrypt, SapAnnounce)
    End Sub
    Friend Shared Sub raiseScreensaverStartRefresh(waitTxt As String)
        RaiseEvent evScreensaverStartRefresh(waitTxt)
    End Sub
    Friend Shared Sub raiseScreensaverStopRefresh()
        RaiseEvent evScreensaverStopRefresh()
    End Sub
    ''' <summary>
    ''' All three values stay strings here; any parsing or range checking is left to the handlers.
    ''' </summary>
    Friend Shared Sub raiseScreensaverEditValue(enable As String, hi As String, lo As String)
        RaiseEvent evScreensaverEditValue(enable, hi, lo)
    End Sub
    Friend Shared Sub raiseMasterBackupStartRefresh(waitTxt As String)
        RaiseEvent evMasterBackupStartRefresh(waitTxt)
    End Sub
    Friend Shared Sub raiseMasterBackupStopRefresh()
        RaiseEvent evMasterBackupStopRefresh()
    End Sub


End Class

' Holds the single coalesced change kept per UID: its kind, an optional metadata copy, an optional
' state snapshot, deletion and state flags, and the sequence of its latest merge.
Imports System
Imports FireBaseClient

''' <summary>Change aggregated by UID before transition to Firebase.</summary>
Friend NotInheritable Class ECloudPendingChange

    Public Property Uid As String


    Public Property Kind As Global.NEOc.ECloudPendingChangeKind


    Public Property Metadata As FireBaseClient.System


    Public Property State As Global.NEOc.ECloudStateSnapshot


    Public Property IsDeleted As Boolean


    Public Property HasState As Boolean


    Public Property Sequence As Long


    Public ReadOnly Property LastConnectionDate As String
        Get
            ' Yields an empty string when no state snapshot exists.
            Return If(State?.LastConnectionDate, String.Empty)
        End Get
    End Property


End Class

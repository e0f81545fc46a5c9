' Coalesces local changes so that at most one pending change exists per UID, and hands them out in
' the order each UID was first queued. Every Enqueue call goes through Merge, which under one lock
' builds a replacement entry from the current one and a new sequence number, and queues the UID
' only when it had no entry. TryDequeue and Drain remove entries in that queue order, and Clear
' empties both collections together.
Imports System.Collections.Generic

''' <summary>Coalescer for local changes while Firebase is not yet ready.</summary>
Friend NotInheritable Class ECloudPendingChanges

    ''' <summary>
    ''' Guards the dictionary, the queue and the sequence counter together.
    ''' </summary>
    ReadOnly _syncRoot As New Object()
    ReadOnly _changes As New Dictionary(Of String, Global.NEOc.ECloudPendingChange)(StringComparer.Ordinal)
    ''' <summary>
    ''' Each UID appears here once while it has an entry, and later merges keep its original place.
    ''' </summary>
    ReadOnly _readyUids As New Queue(Of String)
    ''' <summary>
    ''' Incremented on every merge, even one that leaves the entry unchanged.
    ''' </summary>
    Dim _sequence As Long

    ''' <summary>Number of UIDs waiting for delivery.</summary>
    Public ReadOnly Property Count As Integer
        Get
            SyncLock _syncRoot : Return _changes.Count : End SyncLock
        End Get
    End Property

    ''' <summary>Registers a local metadata update, no matter how many times.</summary>
    Public Sub EnqueueMetadata(ByVal source As Global.FireBaseClient.System)


        If source Is Nothing OrElse String.IsNullOrEmpty(source.uid) Then Return
        ' Keeps any pending state and flags, so a pending deletion stays IsDeleted while Kind
        ' becomes Metadata.
        Merge(source.uid, Function(current, sequence)
                              Dim result = CopyOf(current, source.uid, sequence)
                              result.Kind = ECloudPendingChangeKind.Metadata
                              result.Metadata = ECloudSystemsStore.CloneSystem(source)
                              Return result
                          End Function)
    End Sub

    ''' <summary>Registers a deletion, which also outweighs any pending state update.</summary>
    Public Sub EnqueueDelete(ByVal uid As String)


        If String.IsNullOrEmpty(uid) Then Return
        Merge(uid, Function(current, sequence)
                       ' Drops any pending metadata and state, so only the deletion remains.
                       Return New Global.NEOc.ECloudPendingChange() With {.Uid = uid, .Kind = ECloudPendingChangeKind.Delete, .IsDeleted = True, .Sequence = sequence}
                   End Function)
    End Sub

    ''' <summary>Registers the most recent value of the logged-in state.</summary>
    Public Sub EnqueueState(ByVal uid As String, ByVal value As String, ByVal intervalMinutes As UInt16, ByVal nowUtc As DateTime)


        If String.IsNullOrEmpty(uid) Then Return
        Merge(uid, Function(current, sequence)


                       ' A pending pure deletion absorbs the state update and keeps its old
                       ' Sequence, while a deletion followed by metadata still takes the state.
                       If current IsNot Nothing AndAlso current.IsDeleted AndAlso current.Metadata Is Nothing Then Return current


                       Dim result = CopyOf(current, uid, sequence)
                       ' When metadata is pending, Kind stays Metadata and the state travels with
                       ' it.
                       result.Kind = If(result.Metadata Is Nothing, ECloudPendingChangeKind.State, ECloudPendingChangeKind.Metadata)
                       result.State = New Global.NEOc.ECloudStateSnapshot(uid, value, intervalMinutes, nowUtc)
                       result.HasState = True
                       Return result
                   End Function)
    End Sub

    ''' <summary>Legacy compatibility overload: it uses the current UTC value at the time of queuing.</summary>
    Public Sub EnqueueState(ByVal uid As String, ByVal value As String)


        EnqueueState(uid, value, 0US, DateTime.UtcNow)
    End Sub

    ''' <summary>Removes and returns the next pending change in arrival-UID order.</summary>
    Public Function TryDequeue(ByRef change As Global.NEOc.ECloudPendingChange) As Boolean
        SyncLock _syncRoot


            ' A UID with no entry is skipped and the next one is tried.
            While _readyUids.Count > 0


                Dim uid = _readyUids.Dequeue()

                If _changes.TryGetValue(uid, change) Then


                    ' A later merge for this UID then starts fresh at the tail of the queue.
                    _changes.Remove(uid)
                    Return True


                End If

            End While

            change = Nothing
            Return False

        End SyncLock

    End Function

    ''' <summary>Removes and returns up to the given number of pending changes.</summary>
    Public Function Drain(ByVal maximum As Integer) As IList(Of Global.NEOc.ECloudPendingChange)
        Dim result As New List(Of Global.NEOc.ECloudPendingChange)()
        Dim change As Global.NEOc.ECloudPendingChange = Nothing
        ' The count is checked first so nothing is dequeued past the limit, and a maximum of zero
        ' or less yields an empty list.
        While result.Count < maximum AndAlso TryDequeue(change)
            result.Add(change)
        End While
        Return result
    End Function


    ''' <summary>Empties all pending changes.</summary>
    Public Sub Clear()
        SyncLock _syncRoot
            _changes.Clear()
            _readyUids.Clear()
        End SyncLock
    End Sub

    Private Sub Merge(ByVal uid As String, ByVal factory As Func(Of ECloudPendingChange, Long, ECloudPendingChange))


        SyncLock _syncRoot


            Dim current As Global.NEOc.ECloudPendingChange = Nothing
            Dim hadPrevious = _changes.TryGetValue(uid, current)
            _sequence += 1
            ' The factory runs inside the lock and receives Nothing for a UID without an entry.
            _changes(uid) = factory(current, _sequence)


            If Not hadPrevious Then _readyUids.Enqueue(uid)


        End SyncLock

    End Sub

    Private Shared Function CopyOf(ByVal current As Global.NEOc.ECloudPendingChange, ByVal uid As String, ByVal sequence As Long) As Global.NEOc.ECloudPendingChange

        If current Is Nothing Then Return New Global.NEOc.ECloudPendingChange() With {.Uid = uid, .Sequence = sequence}

        ' Carries every field over except Sequence.
        Return New Global.NEOc.ECloudPendingChange() With {.Uid = uid, .Kind = current.Kind, .Metadata = current.Metadata, .State = current.State, .IsDeleted = current.IsDeleted, .HasState = current.HasState, .Sequence = sequence}

    End Function

End Class

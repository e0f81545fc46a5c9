' Tracks which Firebase realtime-database client owns the one active session in the process and
' hands out stamps that let callers tell whether their work still belongs to it. BeginAsync and
' TrySelectAccountAsync reserve a new request, wait on that client's gate, reset its subscriptions
' and then activate it. EndAsync, Invalidate and DisposeDetachedAsync retire it. RunAsync
' serializes work through the gate, RunReadAsync runs counted reads beside it, and both drop
' results whose stamp went stale during the await. The dictionary, active client, generation
' counter and per-entry counters are changed under one shared lock.
Imports System.Threading

Friend NotInheritable Class ECloudSessionCoordinator
    ''' <summary>
    ''' Per-client state. RequestId is bumped whenever a pending begin, select or end on this client
    ''' must give up. Cancellation is replaced on every cancel, so old stamps keep a cancelled
    ''' token. ActiveReads and ReadsCompleted let disposal wait for running reads.
    ''' </summary>
    Private NotInheritable Class SessionEntry
        Friend ReadOnly Gate As New SemaphoreSlim(1, 1)
        Friend Generation As Long
        Friend RequestId As Long
        Friend Cancellation As CancellationTokenSource
        Friend ActiveReads As Integer
        Friend ReadsCompleted As TaskCompletionSource(Of Boolean)
    End Class

    Private Shared ReadOnly SyncRoot As New Object()
    ''' <summary>
    ''' Entries are created lazily by GetEntry and removed only by DisposeDetachedAsync.
    ''' </summary>
    Private Shared ReadOnly Entries As New Dictionary(Of FireBaseClient.FireBaseRealTimeDataBase, SessionEntry)()
    Private Shared _activeDb As FireBaseClient.FireBaseRealTimeDataBase
    ''' <summary>
    ''' Bumped on every reserve, activation, end and invalidation of the active client. Example: a
    ''' reserve moves 5 to 6 and Activate moves 6 to 7, so the stamp holds 7. A later EndAsync makes
    ''' it 8, and IsCurrent then rejects that stamp.
    ''' </summary>
    Private Shared _activeGeneration As Long

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing for a null client; otherwise the first call adds an entry with a fresh token
    ''' source.
    ''' </summary>
    Private Shared Function GetEntry(db As FireBaseClient.FireBaseRealTimeDataBase) As SessionEntry
        If db Is Nothing Then Return Nothing

        SyncLock SyncRoot
            Dim entry As SessionEntry = Nothing
            If Not Entries.TryGetValue(db, entry) Then
                entry = New SessionEntry() With {.Cancellation = New CancellationTokenSource()}
                Entries.Add(db, entry)
            End If

            Return entry
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns Nothing unless db is the active client. The nested SyncLock inside GetEntry is on
    ''' the same object, and Monitor locks are reentrant, so it cannot deadlock.
    ''' </summary>
    Friend Shared Function Capture(db As FireBaseClient.FireBaseRealTimeDataBase) As ECloudSessionStamp
        If db Is Nothing Then Return Nothing

        SyncLock SyncRoot
            If Not ReferenceEquals(_activeDb, db) Then Return Nothing

            Dim entry = GetEntry(db)
            Return New ECloudSessionStamp(db,
                                          db.UserUid,
                                          db.SelectedUserUid,
                                          _activeGeneration,
                                          entry.Cancellation.Token)
        End SyncLock
    End Function

    ''' <summary>
    ''' The cancellation check runs without the lock. A stamp also goes stale if the client's user
    ''' or selected account changes while the generation stays the same. The client's null ids are
    ''' compared as empty strings.
    ''' </summary>
    Friend Shared Function IsCurrent(stamp As ECloudSessionStamp) As Boolean
        If stamp Is Nothing OrElse stamp.Db Is Nothing OrElse stamp.Token.IsCancellationRequested Then
            Return False
        End If

        SyncLock SyncRoot
            Return ReferenceEquals(_activeDb, stamp.Db) AndAlso
                   _activeGeneration = stamp.Generation AndAlso
                   String.Equals(stamp.UserUid, If(stamp.Db.UserUid, String.Empty), StringComparison.Ordinal) AndAlso
                   String.Equals(stamp.SelectedUserUid, If(stamp.Db.SelectedUserUid, String.Empty), StringComparison.Ordinal)
        End SyncLock
    End Function

    ''' <summary>
    ''' Cancels every stamp issued for this client and supersedes its pending requests. It only
    ''' clears the active session when db is the active client.
    ''' </summary>
    Friend Shared Sub Invalidate(db As FireBaseClient.FireBaseRealTimeDataBase)
        If db Is Nothing Then Return

        Dim entry = GetEntry(db)
        SyncLock SyncRoot
            CancelGeneration(entry)
            entry.RequestId += 1

            If ReferenceEquals(_activeDb, db) Then
                _activeGeneration += 1
                _activeDb = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Ends the active session when it belongs to the given Firebase user, before another account
    ''' of the same login is selected. The session is held in this process, so the credential is
    ''' not needed to end it.
    ''' </summary>
    Friend Shared Function InvalidateSessionForFirebaseUserUidAsync(firebaseUserUid As String, credential As String) As Task
        Dim db As FireBaseClient.FireBaseRealTimeDataBase
        SyncLock SyncRoot
            db = _activeDb
        End SyncLock
        If db IsNot Nothing AndAlso String.Equals(db.UserUid, firebaseUserUid, StringComparison.Ordinal) Then Invalidate(db)
        Return Task.CompletedTask
    End Function

    ''' <summary>
    ''' Returns Nothing if a newer request bumped RequestId after the reservation. The stamp's token
    ''' comes from the source created during that reservation.
    ''' </summary>
    Private Shared Function Activate(db As FireBaseClient.FireBaseRealTimeDataBase, entry As SessionEntry, requestId As Long) As ECloudSessionStamp
        SyncLock SyncRoot
            If entry.RequestId <> requestId Then Return Nothing

            _activeDb = db
            _activeGeneration += 1
            entry.Generation = _activeGeneration
            Return New ECloudSessionStamp(db, db.UserUid, db.SelectedUserUid, entry.Generation, entry.Cancellation.Token)
        End SyncLock
    End Function

    ''' <summary>
    ''' Cancels and supersedes both the active client and db, then leaves no client active. If db is
    ''' itself active, its RequestId rises twice; for example, 3 becomes 5 and 5 is returned.
    ''' </summary>
    Private Shared Function ReserveGeneration(db As FireBaseClient.FireBaseRealTimeDataBase, entry As SessionEntry) As Long
        SyncLock SyncRoot
            If _activeDb IsNot Nothing Then
                Dim active = GetEntry(_activeDb)
                CancelGeneration(active)
                active.RequestId += 1
            End If

            CancelGeneration(entry)
            entry.RequestId += 1
            _activeDb = Nothing
            _activeGeneration += 1
            Return entry.RequestId
        End SyncLock
    End Function

    ''' <summary>
    ''' Disposes the old source and replaces it, so tokens already handed out stay cancelled while
    ''' later stamps get an uncancelled token.
    ''' </summary>
    Private Shared Sub CancelGeneration(entry As SessionEntry)
        If entry.Cancellation IsNot Nothing AndAlso Not entry.Cancellation.IsCancellationRequested Then
            entry.Cancellation.Cancel()
        End If

        entry.Cancellation?.Dispose()
        entry.Cancellation = New CancellationTokenSource()
    End Sub

    ''' <summary>
    ''' IsCurrent re-enters the same lock, so this check and the lookup happen together.
    ''' </summary>
    Private Shared Function TryGetCurrentEntry(stamp As ECloudSessionStamp, ByRef entry As SessionEntry) As Boolean
        SyncLock SyncRoot
            Return IsCurrent(stamp) AndAlso Entries.TryGetValue(stamp.Db, entry)
        End SyncLock
    End Function

    ''' <summary>
    ''' The check and the increment share one lock hold. Once Invalidate has made a stamp stale, no
    ''' new read can start, so the count that DisposeDetachedAsync waits on can only fall.
    ''' </summary>
    Private Shared Function TryAcquireRead(stamp As ECloudSessionStamp, entry As SessionEntry) As Boolean
        SyncLock SyncRoot
            If Not IsCurrent(stamp) Then Return False
            entry.ActiveReads += 1
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' With two readers the count goes 2 to 1 with no signal, then 1 to 0, which completes the
    ''' waiter. The waiter is completed outside the lock so that its continuations do not run while
    ''' the lock is held.
    ''' </summary>
    Private Shared Sub ReleaseRead(entry As SessionEntry)
        Dim completed As TaskCompletionSource(Of Boolean) = Nothing
        SyncLock SyncRoot
            entry.ActiveReads -= 1
            If entry.ActiveReads = 0 Then
                completed = entry.ReadsCompleted
                entry.ReadsCompleted = Nothing
            End If
        End SyncLock

        completed?.TrySetResult(True)
    End Sub

    ''' <summary>
    ''' All waiters share one completion source, which ReleaseRead completes when the count reaches
    ''' zero.
    ''' </summary>
    Private Shared Function WaitForReadsAsync(entry As SessionEntry) As Task
        SyncLock SyncRoot
            If entry.ActiveReads = 0 Then Return Task.CompletedTask
            If entry.ReadsCompleted Is Nothing Then
                entry.ReadsCompleted = New TaskCompletionSource(Of Boolean)()
            End If
            Return entry.ReadsCompleted.Task
        End SyncLock
    End Function

    ''' <summary>
    ''' Holding the gate for the whole operation serializes this call with other RunAsync calls and
    ''' with lifecycle steps on the same client, but not with RunReadAsync. Exceptions from the
    ''' operation propagate after the gate is released.
    ''' </summary>
    Friend Shared Async Function RunAsync(Of T)(stamp As ECloudSessionStamp,
                                                 operation As Func(Of FireBaseClient.FireBaseRealTimeDataBase, Task(Of T)),
                                                 Optional emptyValue As T = Nothing) As Task(Of T)
        If stamp Is Nothing OrElse operation Is Nothing Then Return emptyValue

        Dim entry As SessionEntry = Nothing
        If Not TryGetCurrentEntry(stamp, entry) Then Return emptyValue

        Await entry.Gate.WaitAsync().ConfigureAwait(False)
        Try
            If Not IsCurrent(stamp) Then Return emptyValue

            Dim result = Await operation(stamp.Db).ConfigureAwait(False)
            ' A result produced after the session moved on is swapped for emptyValue.
            Return If(IsCurrent(stamp), result, emptyValue)
        Finally
            entry.Gate.Release()
        End Try
    End Function

    ''' <summary>
    ''' Skips the gate, so reads run beside each other and beside gated work. The read count lets
    ''' disposal wait for them before the client is disposed.
    ''' </summary>
    Friend Shared Async Function RunReadAsync(Of T)(stamp As ECloudSessionStamp,
                                                     operation As Func(Of FireBaseClient.FireBaseRealTimeDataBase, Task(Of T)),
                                                     Optional emptyValue As T = Nothing) As Task(Of T)
        If stamp Is Nothing OrElse operation Is Nothing Then Return emptyValue

        Dim entry As SessionEntry = Nothing
        If Not TryGetCurrentEntry(stamp, entry) OrElse Not TryAcquireRead(stamp, entry) Then Return emptyValue

        Try
            Dim result = Await operation(stamp.Db).ConfigureAwait(False)
            Return If(IsCurrent(stamp), result, emptyValue)
        Finally
            ReleaseRead(entry)
        End Try
    End Function

    Friend Shared Async Function TrySelectAccountAsync(db As FireBaseClient.FireBaseRealTimeDataBase,
                                                       selectedUserUid As String) As Task(Of ECloudSessionStamp)
        If db Is Nothing OrElse String.IsNullOrEmpty(selectedUserUid) Then Return Nothing

        Dim entry = GetEntry(db)
        ' Reserving before the await means any newer call supersedes this one even while it still
        ' waits on the gate.
        Dim requestId = ReserveGeneration(db, entry)
        Await entry.Gate.WaitAsync().ConfigureAwait(False)
        Try
            If entry.RequestId <> requestId OrElse Not db.Logged Then Return Nothing

            db.UnsubscribeToUserSystems()
            db.UnsubcriptionToHeartBeatConfig()
            db.SelectedUserUid = selectedUserUid
            ' Continues only if the client reports the requested account after the assignment and
            ' no newer request arrived during the unsubscribe calls.
            If Not String.Equals(db.SelectedUserUid, selectedUserUid, StringComparison.Ordinal) OrElse
               entry.RequestId <> requestId Then Return Nothing
            Return Activate(db, entry, requestId)
        Finally
            entry.Gate.Release()
        End Try
    End Function

    ''' <summary>
    ''' Retires the session under the lock, so stamps stop being current at once, and then
    ''' unsubscribes after taking the gate.
    ''' </summary>
    Friend Shared Async Function EndAsync(stamp As ECloudSessionStamp) As Task
        Dim entry As SessionEntry = Nothing
        If Not TryGetCurrentEntry(stamp, entry) Then Return

        Dim requestId As Long
        SyncLock SyncRoot
            If Not IsCurrent(stamp) Then Return

            CancelGeneration(entry)
            entry.RequestId += 1
            requestId = entry.RequestId
            _activeGeneration += 1
            _activeDb = Nothing
        End SyncLock

        Await entry.Gate.WaitAsync().ConfigureAwait(False)
        Try
            ' A newer begin or select bumped RequestId, so the current subscriptions belong to
            ' that session and are left alone.
            If entry.RequestId <> requestId Then Return
            stamp.Db.UnsubscribeToUserSystems()
            stamp.Db.UnsubcriptionToHeartBeatConfig()
        Finally
            entry.Gate.Release()
        End Try
    End Function

    Friend Shared Async Function DisposeDetachedAsync(db As FireBaseClient.FireBaseRealTimeDataBase) As Task
        If db Is Nothing Then Return

        ' Invalidate comes first so that no new read or gated operation can start. Waiting for
        ' reads and then the gate ensures nothing is still using the client when it is disposed.
        Invalidate(db)
        Dim entry = GetEntry(db)
        Await WaitForReadsAsync(entry).ConfigureAwait(False)
        Await entry.Gate.WaitAsync().ConfigureAwait(False)
        Try
            db.UnsubscribeToUserSystems()
            db.UnsubcriptionToHeartBeatConfig()
            db.Dispose()
        Finally
            entry.Gate.Release()
            SyncLock SyncRoot
                ' Removing the entry means a later GetEntry for the same client creates a fresh
                ' entry.
                Entries.Remove(db)
            End SyncLock
            entry.Cancellation.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Uses the same reserve, gate and activate steps as TrySelectAccountAsync, but leaves the
    ''' selected account unchanged.
    ''' </summary>
    Friend Shared Async Function BeginAsync(db As FireBaseClient.FireBaseRealTimeDataBase) As Task(Of ECloudSessionStamp)
        If db Is Nothing OrElse Not db.Logged Then Return Nothing

        Dim entry = GetEntry(db)
        Dim requestId = ReserveGeneration(db, entry)
        Await entry.Gate.WaitAsync().ConfigureAwait(False)
        Try
            If entry.RequestId <> requestId Then Return Nothing
            db.UnsubscribeToUserSystems()
            db.UnsubcriptionToHeartBeatConfig()
            ' Another thread can bump RequestId while the unsubscribe calls run. Activate also
            ' rechecks it under the lock.
            If entry.RequestId <> requestId Then Return Nothing
            Return Activate(db, entry, requestId)
        Finally
            entry.Gate.Release()
        End Try
    End Function
End Class

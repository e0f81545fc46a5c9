' Keeps one shared cloud client in dbEvacCloud: a login replaces it, and the other functions use
' it for account selection, subscriptions and queries. Logins run one at a time through
' _firebaseLifecycleGate. Each login also takes a request number under _firebaseLifecycleSync, so
' a newer login makes older ones stop and return False. The old client is invalidated, and its
' disposal is chained after any pending cleanup before a fresh client logs in. The other functions
' read dbEvacCloud once into a local, so a concurrent swap cannot change the client partway
' through a call.
Imports System.Buffer
Imports System.Data.OleDb
Imports System.Net.Mail
Imports Firebase.Auth
Imports FireBaseClient
Imports Firebase.Database.Streaming
Imports System.Threading.Tasks
Imports NEOcDataModel

Partial Module mdlMain
    ''' <summary>
    ''' Returns True only when the fresh client logs in, begins a session and this call is still the
    ''' latest request at every check. A losing path disposes the fresh client detached and returns
    ''' False. The request number is taken before waiting on the gate, so a call queued behind the
    ''' gate already outdates earlier callers.
    ''' </summary>
    Friend Async Function FirebaseLoginUserAsync(userEmail As String, license As String) As Task(Of Boolean)
        Dim lifecycleRequest As Long
        SyncLock _firebaseLifecycleSync
            _firebaseLifecycleRequest += 1
            lifecycleRequest = _firebaseLifecycleRequest
        End SyncLock

        Await _firebaseLifecycleGate.WaitAsync().ConfigureAwait(False)
        Try
            Dim obsoleteCloudClient As FireBaseClient.FireBaseRealTimeDataBase
            Dim oldCleanupTask As Task
            ' The request is checked again after each await, because another login may have
            ' incremented the counter in the meantime.
            If Not pIsFirebaseLifecycleCurrent(lifecycleRequest) Then Return False
            SyncLock _firebaseLifecycleSync
                If lifecycleRequest <> _firebaseLifecycleRequest Then Return False
                ' Clearing dbEvacCloud inside the lock means readers see Nothing rather than a
                ' client that is being torn down.
                obsoleteCloudClient = dbEvacCloud
                dbEvacCloud = Nothing
                If obsoleteCloudClient IsNot Nothing Then
                    ECloudSessionCoordinator.Invalidate(obsoleteCloudClient)
                    Dim expectedCleanupTask = _firebaseCleanupTask
                    ' The previous cleanup task is handed to the disposal, so cleanups form a
                    ' chain.
                    _firebaseCleanupTask = Task.Run(Function() pDisposeFirebaseAfterPendingCleanupAsync(expectedCleanupTask, obsoleteCloudClient))
                End If
                oldCleanupTask = _firebaseCleanupTask
            End SyncLock
            ' Awaiting the end of the chain makes the previous client's disposal finish before the
            ' new login starts.
            Await oldCleanupTask.ConfigureAwait(False)

            If Not pIsFirebaseLifecycleCurrent(lifecycleRequest) Then Return False
            Dim freshCloudClient = New FireBaseClient.FireBaseRealTimeDataBase()
            If Not Await freshCloudClient.LoginAsyncUser(userEmail, license).ConfigureAwait(False) OrElse Not pIsFirebaseLifecycleCurrent(lifecycleRequest) Then
                Await ECloudSessionCoordinator.DisposeDetachedAsync(freshCloudClient).ConfigureAwait(False)
                Return False
            End If

            ' Begin only after the fresh login has won the request race.
            Dim sessionStamp = Await ECloudSessionCoordinator.BeginAsync(freshCloudClient).ConfigureAwait(False)
            If sessionStamp Is Nothing OrElse Not pIsFirebaseLifecycleCurrent(lifecycleRequest) Then
                Await ECloudSessionCoordinator.DisposeDetachedAsync(freshCloudClient).ConfigureAwait(False)
                Return False
            End If
            ' The swap repeats the request test under the lock, so only the latest request
            ' publishes its client. A losing request clears sessionStamp so that it falls into the
            ' disposal below.
            SyncLock _firebaseLifecycleSync
                If lifecycleRequest <> _firebaseLifecycleRequest Then
                    sessionStamp = Nothing
                Else
                    dbEvacCloud = freshCloudClient
                End If
            End SyncLock
            If sessionStamp Is Nothing Then
                Await ECloudSessionCoordinator.DisposeDetachedAsync(freshCloudClient).ConfigureAwait(False)
                Return False
            End If
            Return True
        Finally
            ' Releasing the gate in Finally keeps it usable even when login or disposal throws.
            _firebaseLifecycleGate.Release()
        End Try
    End Function


    Friend Async Function FirebaseSelectUserAccountAsync(selectedUserUid As String) As Task(Of ECloudSessionStamp)
        Dim targetClient = dbEvacCloud
        If targetClient Is Nothing Then Return Nothing

        Dim result = Await ECloudSessionCoordinator.TrySelectAccountAsync(targetClient, selectedUserUid).ConfigureAwait(False)
        ' The result is dropped if a login replaced the client while selection ran. Nothing
        ' therefore covers no client, a failed selection and a stale client alike.
        If result Is Nothing OrElse Not ReferenceEquals(dbEvacCloud, targetClient) Then Return Nothing
        Return result

    End Function


    ''' <summary>
    ''' Returns False without subscribing when there is no client or it is not logged in. Otherwise
    ''' the client's own result is passed through.
    ''' </summary>
    Friend Async Function FirebaseSubscribeToUserSystems(userSystemAction As Action(Of String, FireBaseClient.System, FirebaseEventType)) As Task(Of Boolean)
        Dim cloudClient = dbEvacCloud
        If cloudClient Is Nothing Then Return False
        If Not cloudClient.Logged Then
            Return False
        End If

        Return Await cloudClient.SubscribeToUserSystems(userSystemAction)
    End Function

    Friend Async Function FirebaseSubscribeToUserSystemsStateAll(userSystemStateAction As Action(Of String, String, Object, FirebaseEventType)) As Task(Of Boolean)
        Dim cloudClient = dbEvacCloud
        If cloudClient Is Nothing Then Return False
        If Not cloudClient.Logged Then
            Return False
        End If

        Return Await cloudClient.SubscribeToUserSystemsStateAll(userSystemStateAction)


    End Function


    ''' <summary>
    ''' Unlike the partners query, this yields Nothing when there is no usable client, so callers
    ''' must check for it.
    ''' </summary>
    Friend Async Function FirebaseGetSystemsAsync() As Task(Of List(Of FireBaseClient.System))

        Dim cloudClient = dbEvacCloud
        If cloudClient Is Nothing Then Return Nothing
        If Not cloudClient.Logged Then
            Return Nothing
        End If

        Return Await cloudClient.GetSystemsAsync()


    End Function

    Friend Async Function FirebaseGetPartnersAsync() As Task(Of List(Of Partner))

        Dim cloudClient = dbEvacCloud
        If cloudClient Is Nothing Then Return New List(Of Partner)
        If Not cloudClient.Logged Then
            Return New List(Of Partner)
        End If

        ' A Nothing from the client becomes an empty list, so this function never returns Nothing.
        Dim partners As List(Of FireBaseClient.Partner) = Await cloudClient.GetPartnersAsync()
        If partners Is Nothing Then
            partners = New List(Of FireBaseClient.Partner)
        End If

        Return partners


    End Function

End Module

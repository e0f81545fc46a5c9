' Gives callers one cloud session's view of Firebase data: reads for the profile, systems,
' partners, heartbeat config and user, plus subscriptions to systems, system state and heartbeat.
' Each call passes the stored session stamp and a lambda over the database object to
' ECloudSessionCoordinator, which runs it. The class keeps no state besides that stamp. Partner
' and heartbeat reads go through ReadAsync and throw when the stamp is stale. The other calls pass
' a fallback value to the coordinator instead.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Threading.Tasks
Imports FireBaseClient

''' <summary>
''' Session-scoped implementation of <see cref="IECloudSystemsSource"/>.
''' Holds the cloud session stamp it was created with. Reads through
''' <see cref="ReadAsync"/> are checked against <see cref="IsCurrent"/>.
'''
''' All Firebase connection management is owned by
''' <see cref="ECloudSessionCoordinator"/>; this class only forwards calls.
'''
''' Obtain an instance via <see cref="CreateAsync"/>.
''' </summary>
Friend NotInheritable Class ECloudSystemsSource
    Implements IECloudSystemsSource

    ''' <summary>
    ''' Fixed at construction, so every call on this instance targets the same session even after a
    ''' newer one starts.
    ''' </summary>
    Private ReadOnly _session As ECloudSessionStamp

    ''' <summary>
    ''' Private so that instances come only from CreateAsync, which refuses to wrap a missing stamp.
    ''' </summary>
    Private Sub New(session As ECloudSessionStamp)
        _session = session
    End Sub

    Public ReadOnly Property IsCurrent As Boolean Implements IECloudSystemsSource.IsCurrent
        Get
            ' Asked of the coordinator on each access rather than cached, so consecutive reads can
            ' differ if the session ends in between.
            Return ECloudSessionCoordinator.IsCurrent(_session)
        End Get
    End Property

    Public ReadOnly Property Token As CancellationToken Implements IECloudSystemsSource.Token
        Get
            Return _session.Token
        End Get
    End Property

    '''<summary>Gets the currently selected auth entry for the cloud session's auth user.</summary>
    ReadOnly Property SelectedAccount As UserAuth Implements IECloudSystemsSource.SelectedAccount
        Get
            ' A stale session yields Nothing rather than an entry from a newer session's data.
            If Not IsCurrent Then Return Nothing
            Dim entries = _session.Db.UserAuthEntriesByAuthUser
            If entries Is Nothing Then Return Nothing
            ' Uids are compared ordinally and case-sensitively; if several entries share the uid,
            ' the first in list order wins.
            Return entries.FirstOrDefault(Function(a) String.Equals(a.userUid, _session.SelectedUserUid, StringComparison.Ordinal))
        End Get
    End Property

#Region "Reads"

    Public Function GetProfileAsync() As Task(Of UserProfile) Implements IECloudSystemsSource.GetProfileAsync
        ' Unlike GetPartnersAsync, this read does no stamp check of its own; Nothing is the
        ' fallback handed to the coordinator.
        Return ECloudSessionCoordinator.RunAsync(Of UserProfile)(
            _session, Function(db) db.GetUserProfile(), Nothing)
    End Function

    Public Function GetSystemsAsync() As Task(Of List(Of FireBaseClient.System)) Implements IECloudSystemsSource.GetSystemsAsync
        Return ECloudSessionCoordinator.RunAsync(Of List(Of FireBaseClient.System))(
            _session, Function(db) db.GetSystemsAsync(), Nothing)
    End Function

    Public Function GetPartnersAsync() As Task(Of List(Of Partner)) Implements IECloudSystemsSource.GetPartnersAsync
        ' Routed through ReadAsync, so a stale session raises OperationCanceledException instead
        ' of producing a value.
        Return ReadAsync(Function(db) db.GetPartnersAsync())
    End Function

    Public Function GetHeartbeatAsync() As Task(Of HeartBeatConfig) Implements IECloudSystemsSource.GetHeartbeatAsync
        Return ReadAsync(Function(db) db.GetHeartBeatConfig())
    End Function

    Public Function GetUserAsync() As Task(Of User) Implements IECloudSystemsSource.GetUserAsync
        Return ECloudSessionCoordinator.RunAsync(Of User)(
            _session, Function(db) db.GetUser(), Nothing)
    End Function

#End Region

#Region "Subscriptions"

    Public Function SubscribeSystemsAsync(callback As Action(Of String, FireBaseClient.System, Firebase.Database.Streaming.FirebaseEventType)) As Task(Of Boolean) Implements IECloudSystemsSource.SubscribeSystemsAsync
        ' False is the fallback handed to the coordinator when no subscription result is
        ' available.
        Return ECloudSessionCoordinator.RunAsync(Of Boolean)(
            _session, Function(db) db.SubscribeToUserSystems(callback), False)
    End Function

    Public Function SubscribeAllStatesAsync(callback As Action(Of String, String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Task(Of Boolean) Implements IECloudSystemsSource.SubscribeAllStatesAsync
        Return ECloudSessionCoordinator.RunAsync(Of Boolean)(
            _session, Function(db) db.SubscribeToUserSystemsStateAll(callback), False)
    End Function

    Public Function SubscribeStateAsync(uid As String, callback As Action(Of String, String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Task(Of Boolean) Implements IECloudSystemsSource.SubscribeStateAsync
        ' The database call is synchronous here, so its result is wrapped in a completed task to
        ' fit the coordinator's task-returning delegate.
        Return ECloudSessionCoordinator.RunAsync(Of Boolean)(
            _session, Function(db) Task.FromResult(db.SubscribeToUserSystemState(uid, callback)), False)
    End Function

    Public Function SubscribeHeartbeatAsync(callback As Action(Of String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Task(Of Boolean) Implements IECloudSystemsSource.SubscribeHeartbeatAsync
        Return ECloudSessionCoordinator.RunAsync(Of Boolean)(
            _session, Function(db) Task.FromResult(db.SubscriptionToHeartBeatConfig(callback)), False)
    End Function

    Public Async Function UnsubscribeStateAsync(uid As String) As Task Implements IECloudSystemsSource.UnsubscribeStateAsync
        Await ECloudSessionCoordinator.RunAsync(Of Boolean)(
            _session, Function(db)
                          ' The call returns nothing; the lambda returns True only to satisfy
                          ' RunAsync(Of Boolean), and that result is discarded.
                          db.UnsubscribeToUserSystemState(uid)
                          Return Task.FromResult(True)
                      End Function, False)
    End Function

    Public Async Function UnsubscribeAllStatesAsync() As Task Implements IECloudSystemsSource.UnsubscribeAllStatesAsync
        Await ECloudSessionCoordinator.RunAsync(Of Boolean)(
            _session, Function(db)
                          ' Same pattern as UnsubscribeStateAsync: the Boolean exists only to
                          ' match the coordinator's signature.
                          db.UnsubscribeToUserSystemsStateAll()
                          Return Task.FromResult(True)
                      End Function, False)
    End Function

#End Region

#Region "Lifecycle"

    '''<summary>Ends the cloud session.</summary>
    Function StopAsync() As Task Implements IECloudSystemsSource.StopAsync
        ' Ends the session by passing the coordinator this instance's own stamp.
        Return ECloudSessionCoordinator.EndAsync(_session)
    End Function

#End Region

#Region "Private helpers"

    '''<summary>
    ''' Awaits a db read and throws <see cref="OperationCanceledException"/> if the cloud session
    ''' is stale before the read starts or after it completed.
    ''' </summary>
    Private Async Function ReadAsync(Of T)(operation As Func(Of FireBaseRealTimeDataBase, Task(Of T))) As Task(Of T)
        ' The first check stops a stale session from starting a read at all.
        If Not IsCurrent Then Throw New OperationCanceledException(Token)
        ' ConfigureAwait(False) means the rest of the method may resume off the caller's context.
        Dim result As T = Await ECloudSessionCoordinator.RunReadAsync(_session, operation, Nothing _
                          ).ConfigureAwait(False)
        ' The second check rejects results that arrive after the session went stale during the
        ' await, so callers never get data from an ended session.
        If Not IsCurrent Then Throw New OperationCanceledException(Token)
        Return result
    End Function

    '''<summary>Awaits <see cref="ECloudSessionCoordinator.BeginAsync"/> and wraps the resulting stamp</summary>
    Public Shared Async Function CreateAsync(db As FireBaseRealTimeDataBase) As Task(Of IECloudSystemsSource)
        Dim stamp = Await ECloudSessionCoordinator.BeginAsync(db
                )
        ' Callers must handle Nothing, which is returned when the coordinator produces no stamp.
        If stamp Is Nothing Then Return Nothing
        Return New ECloudSystemsSource(stamp)
    End Function

#End Region
End Class

''' <summary>
''' Declares the contract for a Firebase-backed source of cloud systems: one-shot async reads of the
''' profile, systems, partners, heartbeat config and user, plus streaming subscriptions that hand
''' each change to a caller's callback along with its FirebaseEventType. StopAsync ends the source.
''' The enum names three kinds of pending change: metadata, delete and state.
''' </summary>
Friend Enum ECloudPendingChangeKind
    Metadata
    Delete
    State
End Enum

Friend Interface IECloudSystemsSource
    ReadOnly Property IsCurrent As Boolean
    ReadOnly Property Token As Threading.CancellationToken
    ReadOnly Property SelectedAccount As FireBaseClient.UserAuth
    Function GetProfileAsync() As Threading.Tasks.Task(Of FireBaseClient.UserProfile)
    Function GetSystemsAsync() As Threading.Tasks.Task(Of List(Of FireBaseClient.System))
    Function GetPartnersAsync() As Threading.Tasks.Task(Of List(Of FireBaseClient.Partner))
    Function GetHeartbeatAsync() As Threading.Tasks.Task(Of FireBaseClient.HeartBeatConfig)
    Function GetUserAsync() As Threading.Tasks.Task(Of FireBaseClient.User)
    Function SubscribeSystemsAsync(callback As Action(Of String, FireBaseClient.System, Firebase.Database.Streaming.FirebaseEventType)) As Threading.Tasks.Task(Of Boolean)
    Function SubscribeAllStatesAsync(callback As Action(Of String, String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Threading.Tasks.Task(Of Boolean)
    ''' <summary>
    ''' State changes can be followed for one uid or for all at once, and each of these two forms
    ''' has its own unsubscribe.
    ''' </summary>
    Function SubscribeStateAsync(uid As String, callback As Action(Of String, String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Threading.Tasks.Task(Of Boolean)
    Function UnsubscribeStateAsync(uid As String) As Threading.Tasks.Task
    Function UnsubscribeAllStatesAsync() As Threading.Tasks.Task
    ''' <summary>
    ''' The heartbeat subscription has no unsubscribe of its own, so StopAsync is the only teardown
    ''' this contract offers for it.
    ''' </summary>
    Function SubscribeHeartbeatAsync(callback As Action(Of String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Threading.Tasks.Task(Of Boolean)
    Function StopAsync() As Threading.Tasks.Task
End Interface

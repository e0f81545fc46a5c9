' Wraps the shared dbEvacCloud connection so the rest of the module can subscribe to cloud
' updates, read cached or remote data and update the default user uid. The synchronous subscribe,
' unsubscribe and cached-read helpers first require dbEvacCloud to exist and be logged in, and
' return False or Nothing otherwise. The async getters await dbEvacCloud directly without that
' guard. FirebaseLogout disposes and clears the shared connection, after which the guarded helpers
' return False or Nothing.
Option Strict Off
Option Explicit On 

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports FireBaseClient
Imports usr.UsrServices.UserSessionServices
Imports MELDAREL.eCloud
Imports MELDAREL.Firebird.DefaultDB

Partial Module mdlMain

    Friend Function FirebaseUnsubscribeToUserSystemsStateAll() As Boolean
        If dbEvacCloud Is Nothing Then Return False
        If Not dbEvacCloud.Logged Then Return False
        ' True only reports that the unsubscribe call was made, because no result from it is used.
        dbEvacCloud.UnsubscribeToUserSystemsStateAll()
        Return True
    End Function

    Friend Function FirebaseSubscribeToUserSystemState(sysId As String, userSystemStateAction As Action(Of String, String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Boolean
        If dbEvacCloud Is Nothing Then Return False
        If Not dbEvacCloud.Logged Then Return False
        ' The Boolean from the subscription call is passed back unchanged.
        Return dbEvacCloud.SubscribeToUserSystemState(sysId, userSystemStateAction)
    End Function

    Friend Function FirebaseUnsubscribeToUserSystemState(sysId As String) As Boolean
        If dbEvacCloud Is Nothing Then Return False
        If Not dbEvacCloud.Logged Then Return False
        dbEvacCloud.UnsubscribeToUserSystemState(sysId)
        Return True
    End Function

    Friend Async Function FirebaseGetSystemsAsync() As Task(Of List(Of FireBaseClient.System))
        ' Unlike the synchronous helpers, this makes no Nothing or Logged check before awaiting.
        Dim systems = Await dbEvacCloud.GetSystemsAsync()

        Return systems
    End Function

    Friend Async Function FirebaseGetPartnersAsync() As Task(Of List(Of Partner))
        Dim partners = Await dbEvacCloud.GetPartnersAsync()

        Return partners
    End Function

    'UserAuth
    Friend Function FirebaseGetUserAuthEntriesByAuthUser() As List(Of UserAuth)
        If dbEvacCloud Is Nothing Then Return Nothing
        If Not dbEvacCloud.Logged Then Return Nothing

        Dim result As List(Of UserAuth) = Nothing

        ' This reads entries already held by dbEvacCloud rather than loading them;
        ' FirebaseLoadUserAuthEntriesByAuthUserAsync fetches them remotely.
        Dim readOnlyCollection = dbEvacCloud.UserAuthEntriesByAuthUser
        ' An unloaded collection yields Nothing rather than an empty list, the same value returned
        ' when not logged in.
        If readOnlyCollection Is Nothing Then
            result = Nothing
        Else
            ' ToList copies the read-only collection into a new list that callers can change.
            result = readOnlyCollection.ToList()
        End If

        Return result
    End Function

    Friend Async Function FirebaseLoadUserAuthEntriesByAuthUserAsync() As Task(Of List(Of UserAuth))
        ' Task.Run starts the async lambda on a thread-pool thread, and awaiting it unwraps the
        ' inner task, so result is the list itself.
        Dim result = Await Task.Run(Async Function()
                                        Return Await dbEvacCloud.GetUserAuthEntriesByAuthUser()
                                    End Function)
        Return result
    End Function

    Friend Async Function FirebaseUpdateDefaultUserUidAsync(defaultUsersChildKey As String, newDefaultUserUId As String) As Task(Of Boolean)

        ' The result is the Boolean returned by UpdateDefaultUserUidValueAsync.
        Dim result = Await Task.Run(Async Function()
                                        Return Await dbEvacCloud.UpdateDefaultUserUidValueAsync(defaultUsersChildKey, newDefaultUserUId)
                                    End Function)

        Return result
    End Function

    Friend Async Function FirebaseGetDefaultUserUidAsync() As Task(Of String)
        Dim result = Await Task.Run(Async Function()
                                        Return Await dbEvacCloud.GetDefaultUserUidValueAsync()
                                    End Function)

        Return result
    End Function

    Friend Function FirebaseSubscribeToHeartBeatConfig(heartBeatCfgAction As Action(Of String, Object, Firebase.Database.Streaming.FirebaseEventType)) As Boolean
        If dbEvacCloud Is Nothing Then Return False
        If Not dbEvacCloud.Logged Then Return False
        Return dbEvacCloud.SubscriptionToHeartBeatConfig(heartBeatCfgAction)
    End Function
    Friend Function FirebaseUnsubscribeToHeartBeatConfig() As Boolean
        If dbEvacCloud Is Nothing Then Return False
        If Not dbEvacCloud.Logged Then Return False
        dbEvacCloud.UnsubcriptionToHeartBeatConfig()

        Return True
    End Function

    Friend Async Function FirebaseGetHeartBeatConfig() As Task(Of HeartBeatConfig)
        Dim hbConfig = Await dbEvacCloud.GetHeartBeatConfig()

        Return hbConfig
    End Function
    'End UserAuth

    'User
    Friend Async Function FirebaseGetLoggedUserProfileAsync() As Task(Of UserProfile)

        Dim uProfile = Await dbEvacCloud.GetUserProfileAsync
        Return uProfile
    End Function

    Friend Async Function FirebaseGetSystemStateAsync(sysId As String) As Task(Of SystemState)
        Dim sysState = Await dbEvacCloud.GetSystemStateAsync(sysId)

        Return sysState
    End Function

    Friend Sub FirebaseLogout()
        If dbEvacCloud IsNot Nothing Then
            ' Dispose runs before the reference is cleared so the instance is released. Clearing
            ' it makes later guarded calls return False or Nothing.
            dbEvacCloud.Dispose()
            dbEvacCloud = Nothing
        End If
    End Sub

    Friend Function fbCheckSOVersionLessThanWindows11() As Boolean

        Dim retVal As Boolean = False

        Dim osVs As Version = Environment.OSVersion.Version
        ' Windows 11 still reports major version 10 and is told apart by build 22000 or higher.
        ' For example, 10.0.19045 gives True, 10.0.22631 gives False, and 6.3 gives True.
        If osVs.Major < 10 OrElse (osVs.Major = 10 And osVs.Build < 22000) Then

            retVal = True
        End If

        Return retVal

    End Function

End Module

Partial Module mdlMain


    '
    ' Firebase Realtime Database API
    '
    ' Every call returns an empty result when there is no cloud database
    ' or it is not logged in.
    Friend Async Function FirebaseLoadUserAuthEntriesByAuthUserAsync() As Task(Of List(Of FireBaseClient.UserAuth))
        ' Callers get Nothing, not an empty list, when there is no database or no login.
        If dbEvacCloud Is Nothing Then Return Nothing
        If Not dbEvacCloud.Logged Then Return Nothing
		Await dbEvacCloud.LoadUserAuthEntriesByAuthUserAsync()
		Dim results As IReadOnlyList(Of FireBaseClient.UserAuth) = dbEvacCloud.UserAuthEntriesByAuthUser

		' ToList gives the caller its own list. Nothing here means the client had no entries.
		If results IsNot Nothing Then Return results.ToList
		
		Return Nothing
    End Function



	Friend Async Function FirebaseUpdateDefaultUserUidAsync(defaultUsersChildKey As String, newDefaultUserUId As String) As Task(Of Boolean)
		If dbEvacCloud Is Nothing Then Return False
		' False covers both not logged in and an update the client rejected.
		If Not dbEvacCloud.Logged Then		Return False
		'
		Return Await dbEvacCloud.UpdateDefaultUserUidAsync(defaultUsersChildKey, newDefaultUserUId)
	End Function

	Friend Async Function FirebaseGetDefaultUserUidAsync() As Task(Of String)
		If dbEvacCloud Is Nothing Then Return Nothing
		If Not dbEvacCloud.Logged Then		Return Nothing
		'
		Return Await dbEvacCloud.GetDefaultUserUidAsync()
	End Function

	Friend Async Function FirebaseGetHeartBeatConfig() As Task(Of FireBaseClient.HeartBeatConfig)
		If dbEvacCloud Is Nothing Then Return Nothing
		If Not dbEvacCloud.Logged Then		Return Nothing
		'
		Return Await dbEvacCloud.GetHeartBeatConfig()
	End Function

	''' <summary>
	''' 2025-07-24
	''' get the profile of the logged user
	''' </summary>
	Friend Async Function FirebaseGetLoggedUserProfileAsync() As Task(Of FireBaseClient.UserProfile)
		If dbEvacCloud Is Nothing Then Return Nothing
		If Not dbEvacCloud.Logged Then		Return nothing
		'
		Return Await dbEvacCloud.GetUserProfile()
	End Function

	''' <summary>
	''' 2025-07-24
	''' </summary>
	Friend Async Function FirebaseGetSystemStateAsync(sysId As String) As Task(Of FireBaseClient.SystemState)
        If dbEvacCloud Is Nothing Then Return Nothing
        If Not dbEvacCloud.Logged Then Return Nothing
        '
        Return Await dbEvacCloud.GetSystemStateAsync(sysId)
    End Function


    ''' <summary>
    ''' Signs the application user in again with the stored credential, as the cloud login did:
    ''' the principal's name is the e-mail. isAuth tells whether it worked.
    ''' </summary>
    Friend Function FirebaseAuth(cred As String, ByRef isAuth As Boolean) As Boolean
        isAuth = FirebaseLoginUserAsync(My.User.Name.Trim(), cred).GetAwaiter().GetResult()
        Return isAuth
    End Function

    ' Cloud cleanup: wait for the previous cleanup, then dispose the retired database.
    Private Async Function pDisposeFirebaseAfterPendingCleanupAsync(previousCleanup As Task, retiringDb As FireBaseClient.FireBaseRealTimeDataBase) As Task
        ' Waiting first keeps cleanups in order, so two retired databases are never disposed at
        ' the same time. A failed earlier cleanup is ignored so this database is still disposed.
        Try
            ' Wait for any pending cloud cleanup to finish.
            ' ConfigureAwait(False) avoids posting continuations to the UI thread.
            Await previousCleanup.ConfigureAwait(False)
        Catch
            ' Swallow
        End Try
        ' Failures here are swallowed too, so the task this function returns never faults, and a
        ' chained later cleanup always gets to run.
        Try
            Await ECloudSessionCoordinator.DisposeDetachedAsync(retiringDb).ConfigureAwait(False)
        Catch
            ' Swallow
        End Try
    End Function

End Module

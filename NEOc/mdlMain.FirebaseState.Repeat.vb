' Lets the rest of the module read and update cloud data through the shared dbEvacCloud client
' without checking it first. Each function returns Nothing, or False for the update, when the
' client is missing or not logged in. Otherwise it awaits the matching client call and passes its
' result back unchanged.
Partial Module mdlMain

#Region "events"


#Region "cloud access"

    Friend Async Function FirebaseGetDefaultUserUidAsync() As Task(Of String)
        ' The Nothing check must come before reading Logged, which would throw on a missing
        ' client.
        If dbEvacCloud Is Nothing Then
            Return Nothing
        End If

        If Not dbEvacCloud.Logged Then
            Return Nothing
        End If

        Return Await dbEvacCloud.GetDefaultUserUidAsync
    End Function

    ''' <summary>
    ''' False here means either that no call was made or that the client reported failure; callers
    ''' cannot tell which.
    ''' </summary>
    Friend Async Function FirebaseUpdateDefaultUserUidAsync(uid As String,
                                                            pass As String) As Task(Of Boolean)
        If dbEvacCloud Is Nothing Then
            Return False
        End If

        If Not dbEvacCloud.Logged Then
            Return False
        End If

        Dim result =
                Await dbEvacCloud.UpdateDefaultUserUidAsync(uid,
                                                            pass)
        Return result
    End Function

    Friend Async Function FirebaseGetHeartBeatConfig() As Task(Of FireBaseClient.HeartBeatConfig)
        If dbEvacCloud Is Nothing Then
            Return Nothing
        End If

        If Not dbEvacCloud.Logged Then
            Return Nothing
        End If

        Return Await dbEvacCloud.GetHeartBeatConfig
    End Function

    Friend Async Function FirebaseGetUserProfile() As Task(Of FireBaseClient.UserProfile)
        If dbEvacCloud Is Nothing Then
            Return Nothing
        End If

        If Not dbEvacCloud.Logged Then
            Return Nothing
        End If

        Return Await dbEvacCloud.GetUserProfile
    End Function

    ''' <summary>
    ''' The systemId is forwarded to the client as given, without any checks.
    ''' </summary>
    Friend Async Function FirebaseGetSystemState(systemId As String) As Task(Of FireBaseClient.SystemState)

        If dbEvacCloud Is Nothing Then
            Return Nothing
        End If

        If Not dbEvacCloud.Logged Then
            Return Nothing
        End If

        Return Await dbEvacCloud.GetSystemStateAsync(systemId)
    End Function

#End Region

#End Region
End Module

' Stand-in for the maker's cloud client FireBaseClient.FireBaseRealTimeDataBase (on Firebase), which
' can't be had: signs in against the accounts file (CloudData.vb) and answers the signed-in user's reads
' and stream subscriptions from it. The file is looked at every 2 s (and read again at each heartbeat
' period); what changed in the account's systems, their states or the heartbeat is sent to the
' subscribers as InsertOrUpdate or Delete, as a Firebase stream does.
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Xml.Linq
Imports Firebase.Database.Streaming

Namespace FireBaseClient

    Public Class FireBaseRealTimeDataBase
        Implements IDisposable

        Private Const STATE_KEY As String = "lastConnectionDate"
        Private ReadOnly _sync As New Object()
        Private _data As CloudData
        Private _fileStamp As Date
        Private _poll As Timer
        Private ReadOnly _polling As New Object()
        Private _entries As List(Of UserAuth)
        Private _onSystems As Action(Of String, System, FirebaseEventType)
        Private _onAllStates As Action(Of String, String, Object, FirebaseEventType)
        Private ReadOnly _onState As New Dictionary(Of String, Action(Of String, String, Object, FirebaseEventType))
        Private _onHeartBeat As Action(Of String, Object, FirebaseEventType)

        Public ReadOnly Property Logged As Boolean
        ''' <summary>Uid of the signed-in user (the sign-in, not one of its accounts).</summary>
        Public ReadOnly Property UserUid As String
        ''' <summary>Uid of the account the session acts as; reads and subscriptions follow it.</summary>
        Public Property SelectedUserUid As String

        Public ReadOnly Property UserAuthEntriesByAuthUser As IReadOnlyList(Of UserAuth)
            Get
                Return _entries?.AsReadOnly()
            End Get
        End Property

#Region "Sign-in"

        ''' <summary>True when the file has a sign-in with this e-mail and password.</summary>
        Public Function LoginAsyncUser(email As String, password As String) As Task(Of Boolean)
            Return Task.Run(
                Function()
                    Dim data As CloudData
                    Try
                        data = CloudData.Load()
                    Catch ex As Exception
                        Trace.WriteLine("[eCloud stand-in] accounts file not readable: " & ex.Message)
                        Return False
                    End Try
                    Dim login = data.FindLogin(email, password)
                    If login Is Nothing Then Return False
                    SyncLock _sync
                        _data = data
                        _fileStamp = FileStamp()
                        _UserUid = CloudData.A(login, "uid")
                        _entries = CloudData.Accounts(login)
                        _Logged = True
                        If _poll Is Nothing Then _poll = New Timer(AddressOf Poll, Nothing, 2000, 2000)
                    End SyncLock
                    Return True
                End Function)
        End Function

        Public Function LoadUserAuthEntriesByAuthUserAsync() As Task
            Return Task.Run(
                Sub()
                    Try
                        Dim login = CloudData.Load().FindLoginByUid(UserUid)
                        If login IsNot Nothing AndAlso Logged Then _entries = CloudData.Accounts(login)
                    Catch ex As Exception
                        Trace.WriteLine("[eCloud stand-in] accounts file not readable: " & ex.Message)
                    End Try
                End Sub)
        End Function

        ''' <summary>The account that the signed-in user chose last (written by UpdateDefaultUserUidAsync).</summary>
        Public Function GetDefaultUserUidAsync() As Task(Of String)
            Return Task.Run(Function() If(Logged, CloudData.A(CloudData.Load().FindLoginByUid(UserUid), "defaultUserUid"), Nothing))
        End Function

        Public Function UpdateDefaultUserUidAsync(defaultUsersChildKey As String, newDefaultUserUid As String) As Task(Of Boolean)
            Return Task.Run(
                Function()
                    Try
                        Return Logged AndAlso CloudData.SaveDefaultUserUid(defaultUsersChildKey, newDefaultUserUid)
                    Catch ex As Exception
                        Return False
                    End Try
                End Function)
        End Function

        Public Sub Unauthenticate()
            SyncLock _sync
                _Logged = False
                _poll?.Dispose()
                _poll = Nothing
                _onSystems = Nothing
                _onAllStates = Nothing
                _onState.Clear()
                _onHeartBeat = Nothing
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Unauthenticate()
        End Sub

#End Region

#Region "Reads"

        Public Function GetUserProfile() As Task(Of UserProfile)
            Return Read(Function()
                            Dim profile As UserProfile = UserProfile.Undefined
                            Dim account = CurrentAccount()
                            If account Is Nothing OrElse Not [Enum].TryParse(account.userProfile, True, profile) Then profile = UserProfile.Undefined
                            Return profile
                        End Function)
        End Function

        Public Function GetUser() As Task(Of User)
            Return Read(Function()
                            Dim account = CurrentAccount()
                            If account Is Nothing Then Return Nothing
                            Return New User With {.name = account.userName, .parentName = account.partnerName}
                        End Function)
        End Function

        Public Function GetSystemsAsync() As Task(Of List(Of System))
            Return Read(Function() _data.Systems(AccountUid()).Select(AddressOf CloudData.ToSystem).ToList())
        End Function

        Public Function GetPartnersAsync() As Task(Of List(Of Partner))
            Return Read(Function() _data.Partners())
        End Function

        Public Function GetHeartBeatConfig() As Task(Of HeartBeatConfig)
            Return Read(Function() _data.HeartBeat())
        End Function

        Public Function GetSystemStateAsync(uid As String) As Task(Of SystemState)
            Return Read(Function()
                            Dim s = _data.Systems(AccountUid()).FirstOrDefault(Function(e) CloudData.A(e, "uid") = uid)
                            Return If(s Is Nothing, Nothing, New SystemState With {.lastConnectionDate = _data.LastConnection(s)})
                        End Function)
        End Function

#End Region

#Region "Subscriptions"

        ''' <summary>Sends every system of the account, then each change of them.</summary>
        Public Function SubscribeToUserSystems(callback As Action(Of String, System, FirebaseEventType)) As Task(Of Boolean)
            SyncLock _sync
                If Not Logged Then Return Task.FromResult(False)
                _onSystems = callback
                Dim current = _data.Systems(AccountUid()).Select(AddressOf CloudData.ToSystem).ToList()
                Emit(current.Select(Function(s) CType(Sub() callback(s.uid, s, FirebaseEventType.InsertOrUpdate), Action)).ToList())
            End SyncLock
            Return Task.FromResult(True)
        End Function

        ''' <summary>Sends the state (a SystemState) of every system of the account, then each change.</summary>
        Public Function SubscribeToUserSystemsStateAll(callback As Action(Of String, String, Object, FirebaseEventType)) As Task(Of Boolean)
            SyncLock _sync
                If Not Logged Then Return Task.FromResult(False)
                _onAllStates = callback
                Dim current = _data.Systems(AccountUid()).Select(Function(s) Tuple.Create(CloudData.A(s, "uid"), _data.LastConnection(s))).ToList()
                Emit(current.Select(Function(t) CType(Sub() callback(t.Item1, STATE_KEY, New SystemState With {.lastConnectionDate = t.Item2}, FirebaseEventType.InsertOrUpdate), Action)).ToList())
            End SyncLock
            Return Task.FromResult(True)
        End Function

        ''' <summary>Sends the system's lastConnectionDate, then each change of it.</summary>
        Public Function SubscribeToUserSystemState(uid As String, callback As Action(Of String, String, Object, FirebaseEventType)) As Boolean
            SyncLock _sync
                If Not Logged Then Return False
                _onState(uid) = callback
                Dim s = _data.Systems(AccountUid()).FirstOrDefault(Function(e) CloudData.A(e, "uid") = uid)
                If s IsNot Nothing Then
                    Dim value = _data.LastConnection(s)
                    Emit({CType(Sub() callback(uid, STATE_KEY, value, FirebaseEventType.InsertOrUpdate), Action)}.ToList())
                End If
            End SyncLock
            Return True
        End Function

        ''' <summary>Sends "period" and "offset", then each change of them.</summary>
        Public Function SubscriptionToHeartBeatConfig(callback As Action(Of String, Object, FirebaseEventType)) As Boolean
            SyncLock _sync
                If Not Logged Then Return False
                _onHeartBeat = callback
                Dim hb = _data.HeartBeat()
                Emit({CType(Sub() callback("period", hb.period, FirebaseEventType.InsertOrUpdate), Action),
                      CType(Sub() callback("offset", hb.offset, FirebaseEventType.InsertOrUpdate), Action)}.ToList())
            End SyncLock
            Return True
        End Function

        ''' <summary>Ends the systems stream and the state streams.</summary>
        Public Sub UnsubscribeToUserSystems()
            SyncLock _sync
                _onSystems = Nothing
                _onAllStates = Nothing
                _onState.Clear()
            End SyncLock
        End Sub

        Public Function UnsubscribeToUserSystemsNowAsync() As Task
            UnsubscribeToUserSystems()
            Return Task.CompletedTask
        End Function

        Public Sub UnsubscribeToUserSystemsStateAll()
            SyncLock _sync
                _onAllStates = Nothing
            End SyncLock
        End Sub

        Public Sub UnsubscribeToUserSystemState(uid As String)
            SyncLock _sync
                _onState.Remove(uid)
            End SyncLock
        End Sub

        Public Sub UnsubcriptionToHeartBeatConfig()
            SyncLock _sync
                _onHeartBeat = Nothing
            End SyncLock
        End Sub

#End Region

#Region "Private"

        Private Function AccountUid() As String
            Return If(String.IsNullOrEmpty(SelectedUserUid), UserUid, SelectedUserUid)
        End Function

        ''' <summary>The selected account, else the first account of the sign-in.</summary>
        Private Function CurrentAccount() As UserAuth
            Dim entries = _entries
            If entries Is Nothing Then Return Nothing
            Return If(entries.FirstOrDefault(Function(a) a.userUid = SelectedUserUid), entries.FirstOrDefault())
        End Function

        Private Function Read(Of T)(reader As Func(Of T)) As Task(Of T)
            SyncLock _sync
                If Not Logged Then Return Task.FromResult(Of T)(Nothing)
                Return Task.FromResult(reader())
            End SyncLock
        End Function

        Private Shared Function FileStamp() As Date
            Return File.GetLastWriteTimeUtc(CloudData.FilePath)
        End Function

        ''' <summary>Stream events run in order on a pool thread, as they arrive from a stream.</summary>
        Private Shared Sub Emit(events As List(Of Action))
            If events.Count = 0 Then Return
            Task.Run(Sub()
                         For Each ev In events
                             Try
                                 ev()
                             Catch ex As Exception
                                 Trace.WriteLine("[eCloud stand-in] subscriber failed: " & ex.Message)
                             End Try
                         Next
                     End Sub)
        End Sub

        ''' <summary>Reads the file again when it changed or a heartbeat period went by, and sends the differences.</summary>
        Private Sub Poll(state As Object)
            If Not Monitor.TryEnter(_polling) Then Return
            Try
                Dim events As New List(Of Action)
                SyncLock _sync
                    If Not Logged Then Return
                    Dim stamp = FileStamp()
                    If stamp = _fileStamp AndAlso Date.UtcNow < _data.LoadedUtc.AddMinutes(_data.HeartBeat().period) Then Return
                    Dim fresh = CloudData.Load()
                    _fileStamp = stamp
                    Dim before = _data.Systems(AccountUid()).ToDictionary(Function(s) CloudData.A(s, "uid"))
                    Dim after = fresh.Systems(AccountUid()).ToDictionary(Function(s) CloudData.A(s, "uid"))
                    Dim onSystems = _onSystems, onAll = _onAllStates
                    For Each uid In before.Keys.Union(after.Keys).ToList()
                        Dim b As XElement = Nothing, a As XElement = Nothing
                        before.TryGetValue(uid, b)
                        after.TryGetValue(uid, a)
                        Dim kind = If(a Is Nothing, FirebaseEventType.Delete, FirebaseEventType.InsertOrUpdate)
                        If b Is Nothing OrElse a Is Nothing OrElse b.ToString() <> a.ToString() Then
                            Dim sys = If(a Is Nothing, Nothing, CloudData.ToSystem(a))
                            If onSystems IsNot Nothing Then events.Add(Sub() onSystems(uid, sys, kind))
                        End If
                        Dim oldState = If(b Is Nothing, Nothing, _data.LastConnection(b))
                        Dim newState = If(a Is Nothing, Nothing, fresh.LastConnection(a))
                        If oldState <> newState OrElse kind = FirebaseEventType.Delete Then
                            Dim one As Action(Of String, String, Object, FirebaseEventType) = Nothing
                            If _onState.TryGetValue(uid, one) Then events.Add(Sub() one(uid, STATE_KEY, newState, kind))
                            If onAll IsNot Nothing Then events.Add(Sub() onAll(uid, STATE_KEY, If(a Is Nothing, Nothing, New SystemState With {.lastConnectionDate = newState}), kind))
                        End If
                    Next
                    Dim hbOld = _data.HeartBeat(), hbNew = fresh.HeartBeat(), onHb = _onHeartBeat
                    If onHb IsNot Nothing AndAlso hbOld.period <> hbNew.period Then events.Add(Sub() onHb("period", hbNew.period, FirebaseEventType.InsertOrUpdate))
                    If onHb IsNot Nothing AndAlso hbOld.offset <> hbNew.offset Then events.Add(Sub() onHb("offset", hbNew.offset, FirebaseEventType.InsertOrUpdate))
                    _data = fresh
                End SyncLock
                Emit(events)
            Catch ex As Exception
                ' A file caught half-written, or one with an error, is read again at the next look.
                Trace.WriteLine("[eCloud stand-in] accounts file not read: " & ex.Message)
            Finally
                Monitor.Exit(_polling)
            End Try
        End Sub

#End Region

    End Class

End Namespace

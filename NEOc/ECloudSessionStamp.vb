' Captures the database client, the signed-in and selected user UIDs, a generation number and a
' cancellation token in one immutable object, so callers can hold a consistent set of these values
' together.
Imports System.Threading

''' <summary>Immutable snapshot of the state of a connection (db + selected UID + token).</summary>
Friend NotInheritable Class ECloudSessionStamp

    Friend Sub New(ByVal db As Global.FireBaseClient.FireBaseRealTimeDataBase, ByVal userUid As String, ByVal selectedUserUid As String, ByVal generation As Long, ByVal token As CancellationToken)

        Me.Db = db
        ' Null UIDs become empty strings.
        Me.UserUid = If(userUid, String.Empty)
        Me.SelectedUserUid = If(selectedUserUid, String.Empty)
        Me.Generation = generation
        Me.Token = token

    End Sub

    Friend ReadOnly Db As Global.FireBaseClient.FireBaseRealTimeDataBase
    Friend ReadOnly UserUid As String
    Friend ReadOnly SelectedUserUid As String
    Friend ReadOnly Generation As Long
    Friend ReadOnly Token As CancellationToken
End Class

' Stand-in for Firebase.Database (FirebaseDatabase.net, which the package registry here does not serve):
' the kind of change that a stream subscription reports.
Namespace Firebase.Database.Streaming

    Public Enum FirebaseEventType
        InsertOrUpdate
        Delete
    End Enum

End Namespace

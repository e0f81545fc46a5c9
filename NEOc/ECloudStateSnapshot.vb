' Records a locally observed state change: the UID, the last-connection value, an interval in
' minutes and the UTC time supplied by the caller. All of these are fixed at construction and
' exposed only through read-only properties.
Imports System

''' <summary>Immutable state change snapshot observed locally.</summary>
Friend NotInheritable Class ECloudStateSnapshot

    Public Sub New(ByVal uid As String, ByVal lastConnectionDate As String, ByVal intervalMinutes As UInt16, ByVal nowUtc As DateTime)
        Me._Uid = uid
        ' Stored as given without parsing, and ECloudPendingChange.LastConnectionDate reads it
        ' back.
        Me._LastConnectionDate = lastConnectionDate
        Me._IntervalMinutes = intervalMinutes
        ' Taken from the caller rather than from the clock.
        Me._NowUtc = nowUtc
    End Sub


    Private _Uid As String


    Public ReadOnly Property Uid As String
        Get
            Return Me._Uid
        End Get
    End Property


    Private _LastConnectionDate As String


    Public ReadOnly Property LastConnectionDate As String
        Get
            Return Me._LastConnectionDate
        End Get
    End Property


    Private _IntervalMinutes As UInt16


    Public ReadOnly Property IntervalMinutes As UInt16
        Get
            Return Me._IntervalMinutes
        End Get
    End Property


    Private _NowUtc As System.DateTime


    Public ReadOnly Property NowUtc As System.DateTime
        Get
            Return Me._NowUtc
        End Get
    End Property

End Class

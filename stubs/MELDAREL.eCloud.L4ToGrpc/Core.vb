' Stand-in for the Core types of the maker's eCloud gRPC bridge (MELDAREL.eCloud.L4ToGrpc), which can't
' be had: a unit that a core's discovery reports, and the level at which the program connects.
Namespace Core

    Public Enum tAppLevel
        AppLevel_Technical
    End Enum

    ''' <summary>A unit found on a core's network (Isacsi: a bus device behind a controller); text is empty when not sent.</summary>
    Public Class DiscoveredPlusDevice
        Public Property [Type] As String = String.Empty
        Public Property Model As String = String.Empty
        Public Property Key As String = String.Empty
        Public Property Ip As String = String.Empty
        Public Property Mac As String = String.Empty
        Public Property Serial As String = String.Empty
        Public Property Versionfw As String = String.Empty
        Public Property Location As String = String.Empty
        Public Property Description As String = String.Empty
        Public Property Acsidir As Byte
        Public Property Acsiprio As Byte
        Public Property Acsiversion As Byte
        Public Property Isacsi As Boolean
        Public Property Ldadisc As Boolean
    End Class

End Namespace

' Stand-in for the records of the maker's cloud client FireBaseClient (sign-in accounts, systems,
' partners, states, heartbeat): plain data, filled from the stand-in's accounts file (CloudData.vb).
Namespace FireBaseClient

    ''' <summary>Role of an account, as the cloud names it (UserAuth.userProfile holds it as text).</summary>
    Public Enum UserProfile
        Undefined
        Superadmin
        Manufacturer
        Administrator
        Installer
        Maintainer
        [Operator]
        Reporter
        Customer
        Distributor
        Reseller
    End Enum

    ''' <summary>One account that the signed-in user may act as.</summary>
    Public Class UserAuth
        Public Property userUid As String
        Public Property userName As String
        Public Property partnerName As String
        Public Property userProfile As String
    End Class

    Public Class User
        Public Property name As String
        Public Property parentName As String
    End Class

    Public Class Partner
        Public Property uid As String
        Public Property name As String
        Public Property parentUid As String
    End Class

    Public Class SystemState
        Public Property lastConnectionDate As String
    End Class

    ''' <summary>Minutes between two reports of a system, and the grace added to them.</summary>
    Public Class HeartBeatConfig
        Public Property period As Integer
        Public Property offset As Integer
    End Class

    ''' <summary>A core system linked to an account.</summary>
    Public Class System
        Public Property serialNumber As String
        Public Property parentUid As String
        Public Property parentName As String
        Public Property name As String
        Public Property uid As String
        Public Property disabled As Boolean
        Public Property model As String
        Public Property userGroups As List(Of String)
        Public Property coreSoftwareId As String
        Public Property coreSoftwareVersion As String
        Public Property projectName As String
        Public Property country As String
        Public Property location As String
        Public Property comments As String
        Public Property expirationDate As String
        Public Property expired As Boolean
        Public Property accountName As String

        Public Sub New(serialNumber As String, parentUid As String, parentName As String, name As String, uid As String, disabled As Boolean, model As String, userGroups As List(Of String), coreSoftwareId As String, coreSoftwareVersion As String, projectName As String,
                       country As String, location As String, comments As String, expirationDate As String, expired As Boolean, accountName As String)
            Me.serialNumber = serialNumber
            Me.parentUid = parentUid
            Me.parentName = parentName
            Me.name = name
            Me.uid = uid
            Me.disabled = disabled
            Me.model = model
            Me.userGroups = userGroups
            Me.coreSoftwareId = coreSoftwareId
            Me.coreSoftwareVersion = coreSoftwareVersion
            Me.projectName = projectName
            Me.country = country
            Me.location = location
            Me.comments = comments
            Me.expirationDate = expirationDate
            Me.expired = expired
            Me.accountName = accountName
        End Sub
    End Class

End Namespace

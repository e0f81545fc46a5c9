Imports System.Configuration
Imports System.Security.Principal
''' <summary>
''' Identity whose authentication result is fixed in the constructor. Afterwards the properties only
''' report the stored name, flag and role.
''' </summary>
Public Class clsIIdentity
    Implements IIdentity

#Region "Constructors"

    Public Sub New(ByVal name As String, ByVal password As String, Optional ByVal cloud As Boolean = False, Optional profile As clsUserProfile.appUserProfiles = clsUserProfile.appUserProfiles.Undefined)
        ' With cloud set, the password is not checked. The name is accepted as given, and the role
        ' comes from the profile argument, which defaults to Undefined.
        If cloud Then
            nameValue = name
            authenticatedValue = True
            roleValue = New clsUserProfile(profile)
        Else
            If IsValidNameAndPassword(name, password) Then
                nameValue = name
                authenticatedValue = True
                roleValue = New clsUserProfile(mdlUserManagement.appUserGetProfile(name))
            Else
                nameValue = ""
                authenticatedValue = False
                roleValue = New clsUserProfile(clsUserProfile.appUserProfiles.Undefined)
            End If
        End If
    End Sub

#End Region

    Private nameValue As String
    Private authenticatedValue As Boolean
    Private roleValue As clsUserProfile

    ''' <summary>
    ''' Both flags are set only as a side effect of IsValidNameAndPassword, so they stay False on
    ''' the cloud path.
    ''' </summary>
    Private nameOk As Boolean = False

    Private passOk As Boolean = False

    Public ReadOnly Property AuthenticationType() As String _
       Implements System.Security.Principal.IIdentity.AuthenticationType
        Get
            Return "Custom Authentication"
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated() As Boolean _
        Implements System.Security.Principal.IIdentity.IsAuthenticated
        Get
            Return authenticatedValue
        End Get
    End Property

    Public ReadOnly Property IsNameOk() As Boolean
        Get
            Return nameOk
        End Get
    End Property

    Public ReadOnly Property IsPassOk() As Boolean
        Get
            Return passOk
        End Get
    End Property

    Public ReadOnly Property Name() As String _
        Implements System.Security.Principal.IIdentity.Name
        Get
            Return nameValue
        End Get
    End Property

    Public ReadOnly Property Role() As clsUserProfile
        Get
            Return roleValue
        End Get
    End Property

    ' Function that validates a provided name and password.
    Private Function IsValidNameAndPassword(ByVal username As String, ByVal password As String) As Boolean
        Dim hashedPassword As String = Me.GetHashedPassword(username)
        Dim salt As String = mdlUserManagement.appUserGetSalt(username)
        ' A Nothing stored password marks the name as unknown. It is replaced with an empty string
        ' so the comparison below can still run.
        If hashedPassword Is Nothing Then
            nameOk = False
            hashedPassword = ""
        Else
            nameOk = True
        End If
        Dim input As String
        'Checking if is preconfig user
        If Trim(username).ToLower = ConfigurationManager.AppSettings("adnm") Then
            input = mdlUserManagement.appUserCreateHashedPassword(salt, password)
        Else
            input = password
        End If

        ' Success needs both a known name and an exact string match between input and the stored
        ' value.
        If nameOk And input = hashedPassword Then
            passOk = True
            Return True
        Else
            If nameOk Then
                passOk = False
            Else
                passOk = True
            End If
            Return False
        End If
    End Function

    ' Function that returns the hashed password from
    ' the Applicattion Configuration file.
    Private Function GetHashedPassword(ByVal userName As String) As String
        'Checking if is preconfig user
        If Trim(userName).ToLower = ConfigurationManager.AppSettings("adnm") Then
            ' The preconfigured user's stored value is read from the application settings, not
            ' from user management.
            Return ConfigurationManager.AppSettings("adpss")
        Else
            Return mdlUserManagement.appUserGetPassword(userName)
        End If
    End Function

End Class

Imports System.Security.Principal
Imports System.Configuration
Imports NEOc.mdlUserManagement
Imports NEOc.My.Resources

''' <summary>
''' Builds an identity whose name, authentication flag and clsUserProfile are all fixed in the
''' constructor; the properties below only report them afterwards.
''' </summary>
Public Class clsIIdentity
    Implements IIdentity

    Dim nameValue As String
    Dim authenticatedValue As Boolean
    Dim roleValue As clsUserProfile

    ''' <summary>
    ''' Only IsValidNameAndPassword sets these, so both stay False for an identity built through the
    ''' cloud path.
    ''' </summary>
    Dim nameOk As Boolean = False
    Dim passOk As Boolean = False

    Public ReadOnly Property AuthenticationType As String Implements IIdentity.AuthenticationType
        Get
            Return "Custom Authentication"
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated As Boolean Implements IIdentity.IsAuthenticated
        Get
            Return authenticatedValue
        End Get
    End Property

    ''' <summary>
    ''' IsNameOk and IsPassOk tell a caller which part of a failed login was wrong; they carry
    ''' meaning only after the non-cloud path has run.
    ''' </summary>
    Public ReadOnly Property IsNameOk As Boolean
        Get
            Return nameOk
        End Get
    End Property

    Public ReadOnly Property IsPassOk As Boolean
        Get
            Return passOk
        End Get
    End Property

    ''' <param name="cloud">TRUE ommites the validation of the password</param>
    Sub New(name As String, password As String, Optional cloud As Boolean = False, Optional profile As clsUserProfile.appUserProfiles = clsUserProfile.appUserProfiles.Undefined)
        ' The cloud path takes the given name and profile as they are and never reads the stored
        ' user data or the password.
        If (cloud) Then
            nameValue = name
            authenticatedValue = True
            roleValue = New clsUserProfile(profile)
        Else
            If (IsValidNameAndPassword(name, password)) Then
                nameValue = name
                authenticatedValue = True
                roleValue = New clsUserProfile(appUserGetProfile(name))
            Else
                ' A failed login still gets a profile, Undefined, so Role is never Nothing and
                ' every permission check on it reads False.
                nameValue = ""
                authenticatedValue = False
                roleValue = New clsUserProfile(clsUserProfile.appUserProfiles.Undefined)
            End If
        End If
    End Sub

    Public ReadOnly Property Name As String Implements IIdentity.Name
        Get
            Return nameValue
        End Get
    End Property

    Public ReadOnly Property Role As clsUserProfile
        Get
            Return roleValue
        End Get
    End Property

    Private Function IsValidNameAndPassword(username As String,
                                            password As String
                                           ) As Boolean

        ' Both lookups run before the name is known to exist; an unknown user shows up here as a
        ' Nothing password.
        Dim fixedPassword = GetHashedPassword(username)
        Dim fixedSalt = appUserGetSalt(username)

        If fixedPassword Is Nothing Then
            nameOk = False
            ' Replaced by an empty string so the comparison below always works on a string.
            fixedPassword = ""
        Else
            nameOk = True
        End If

        '-> Check the admin password exception
        Dim enteredPassword As String
        ' Only the user whose trimmed, lower-cased name equals the "adnm" setting has the entered
        ' text hashed with its salt through appUserCreateHashedPassword before comparing; for
        ' every other user the entered text is compared as given with the value from
        ' appUserGetPassword.
        If Trim(username).ToLower = ConfigurationManager.AppSettings("adnm") Then
            enteredPassword = appUserCreateHashedPassword(fixedSalt,
                                                          password)
        Else
            enteredPassword = password
        End If

        If nameOk And (enteredPassword = fixedPassword) Then
            passOk = True
            Return True
        Else
            ' passOk ends False only when the name was found and the password did not match; an
            ' unknown name leaves passOk True, so IsNameOk alone reports that case.
            If nameOk Then
                passOk = False
            Else
                passOk = True
            End If
            Return False
        End If

    End Function

    Private Function GetHashedPassword(userName As String) As String
        ' Uses the same name test as IsValidNameAndPassword, so the user matching the "adnm"
        ' setting reads its stored value from the "adpss" app setting instead of
        ' appUserGetPassword.
        If (Trim(userName).ToLower = ConfigurationManager.AppSettings("adnm")) Then
            Return ConfigurationManager.AppSettings("adpss")
        Else
            Return appUserGetPassword(userName)
        End If
    End Function

End Class

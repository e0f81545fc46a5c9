Imports System.Security.Principal

''' <summary>
''' Wraps a clsIIdentity built from the same constructor arguments, so the login check runs as soon
''' as the principal is created.
''' </summary>
Public Class clsIPrincipal
    Implements IPrincipal

    Dim identityValue As clsIIdentity

    Public ReadOnly Property Identity As IIdentity Implements IPrincipal.Identity
        Get
            Return identityValue
        End Get
    End Property

    Public Function IsInRole(role As String) As Boolean Implements IPrincipal.IsInRole
        ' Compares the role text with the string form of the identity's clsUserProfile object, not
        ' with fsGetProfileName.
        Return role = identityValue.Role.ToString
    End Function

    Public Function GetRole() As clsUserProfile
        Return identityValue.Role
    End Function

    Sub New(name As String, password As String, Optional cloud As Boolean = False, Optional profile As clsUserProfile.appUserProfiles = clsUserProfile.appUserProfiles.Undefined)
        identityValue = New clsIIdentity(name, password, cloud, profile)
    End Sub

End Class

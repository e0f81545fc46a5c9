Imports System.Security.Cryptography
Imports System.Configuration

''' <summary>
''' Manages login users stored in the "Users" section of the executable's configuration file. Each
''' entry holds a name, password, salt and profile. One further name and salt come from the
''' AppSettings keys adnm and adslt rather than from the section. Each routine reopens the file, and
''' every write saves it straight away.
''' </summary>
Module mdlUserManagement
    '#####################################################
    ' defines NEOD configuration File Sections
    '#####################################################
    Friend Const usersConfigSectionName As String = "Users"

    ''' <summary>
    ''' Adds the section only when it is absent. A ConfigurationErrorsException is caught and
    ''' ignored, so a read-only file does not stop startup.
    ''' </summary>
    Friend Sub CreateUsersConfigSection()
        Try
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim usersSection As New clsUserConfig
            ' Only a new section is saved: Mono writes a section read here, unchanged, without its entries.
            If config.Sections(usersConfigSectionName) IsNot Nothing Then Exit Sub
            config.Sections.Add(usersConfigSectionName, usersSection)
            usersSection.SectionInformation.ForceSave = True
            config.Save(ConfigurationSaveMode.Modified)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    Friend Sub ReadUsersConfigSection()
        Try
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim usersSection As clsUserConfig = TryCast(ConfigurationManager.GetSection(usersConfigSectionName), clsUserConfig)
            If Not usersSection Is Nothing Then
                For i As Integer = 0 To usersSection.Users.Count - 1
                Next
            End If
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    ''' <summary>
    ''' Call this at startup before the lookup and edit routines. Those routines read
    ''' usersSection.Users without a Nothing check, so they rely on this section existing.
    ''' Encryption with DPAPI happens only on Windows and only once. The CType raises an error if
    ''' the section is still missing, and that error is logged and never thrown.
    ''' </summary>
    Public Sub appUsersInit()
        '############################################################
        ' protects the Users Section 
        '############################################################
        Try
            'create the section if first time
            CreateUsersConfigSection()
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim usersSection As clsUserConfig = CType(config.GetSection(usersConfigSectionName), clsUserConfig)
            ' DPAPI protection exists only on Windows; elsewhere saving a protected section drops the file's sections.
            If Not usersSection.SectionInformation.IsProtected AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then
                usersSection.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                usersSection.SectionInformation.ForceSave = True
                config.Save(ConfigurationSaveMode.Full)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("Users section could not be protected: " & ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' The name is first compared, exactly as passed, with the AppSettings value under adnm, and
    ''' only then looked up in the section.
    ''' </summary>
    Public Function appUserExists(ByVal userName As String) As Boolean
        '############################################################
        ' determine whether the passed userName exists in the Users 
        ' Section of the configuration file or is the Administrator
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        ' There is no trimming or lowercasing here, unlike appUserGetSalt, so " x " does not match
        ' an adnm value of "x" in this check.
        If (ConfigurationManager.AppSettings("adnm") = userName) Then
            Return True
        ElseIf usersSection.Users(userName) IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads only the section, so a name that matches adnm but has no entry returns Nothing. An
    ''' unknown name also returns Nothing, not "".
    ''' </summary>
    Public Function appUserGetPassword(ByVal userName As String) As String
        '############################################################
        ' get the password stored for this user from the user section
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        If usersSection.Users(userName) IsNot Nothing Then
            Return usersSection.Users(userName).Password
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' A match with adnm returns the AppSettings value under adslt. Any other known user gets its
    ''' stored Salt, and an unknown user gets "" (not Nothing, unlike appUserGetPassword).
    ''' </summary>
    Public Function appUserGetSalt(ByVal userName As String) As String
        '############################################################
        ' get the salt value stored for this user from the user section
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        ' The name is trimmed and lowercased before the comparison. For example " Admin " becomes
        ' "admin" and matches an adnm value of "admin", but would not match "Admin".
        If (Trim(userName).ToLower() = ConfigurationManager.AppSettings("adnm")) Then
            Return ConfigurationManager.AppSettings("adslt")
        ElseIf usersSection.Users(userName) IsNot Nothing Then
            Return usersSection.Users(userName).Salt
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Joins the salt with the trimmed password, takes the UTF-16 bytes, hashes them with SHA-1 and
    ''' returns the 20-byte digest as Base64, which is always 28 characters. Example: salt "ab" and
    ''' password " x " give "abx", which is 6 bytes. Only the password is trimmed, so " pw " and
    ''' "pw" hash the same, but leading spaces in the salt still count.
    ''' </summary>
    Public Function appUserCreateHashedPassword(ByVal userSalt As String, ByVal userPassword As String) As String
        '############################################################
        ' creates the hashed password from the given salt and password
        '############################################################
        Dim saltedPassword As String = userSalt + Trim(userPassword)
        Dim encoder As New System.Text.UnicodeEncoding
        Dim saltedPasswordBytes() As Byte = encoder.GetBytes(saltedPassword)
        Dim sha1Algorithm As New SHA1CryptoServiceProvider
        Return Convert.ToBase64String(sha1Algorithm.ComputeHash(saltedPasswordBytes))
    End Function

    ''' <summary>
    ''' A name without an entry, including one that matches only adnm, gets ManufacturerProfile.
    ''' </summary>
    Public Function appUserGetProfile(ByVal userName As String) As clsUserProfile.appUserProfiles
        '############################################################
        ' returns the profile of the user 
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        If usersSection.Users(userName) IsNot Nothing Then
            Return usersSection.Users(userName).Profile
        Else
            Return clsUserProfile.appUserProfiles.ManufacturerProfile
        End If
    End Function

    ''' <summary>
    ''' Removes the entry by name.
    ''' </summary>
    Public Sub appUserDelete(ByVal userName As String)
        '############################################################
        ' Deletes the User from user Settings Section 
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        usersSection.Users.Remove(userName)
        config.Save(ConfigurationSaveMode.Full)     ' Mono writes a removal alone only with Full
    End Sub

    ''' <summary>
    ''' Builds the entry through the three-argument clsUserObject constructor and saves the file
    ''' immediately. Any checks on the password or on duplicate names depend on that constructor and
    ''' on the collection's Add.
    ''' </summary>
    Public Sub appUserAdd(ByVal userName As String, ByVal userPass As String, ByVal userProfile As clsUserProfile.appUserProfiles)
        '############################################################
        ' add a new user to the user Settings Section 
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        Dim newUser As New clsUserObject(userName, userPass, userProfile)
        usersSection.Users.Add(newUser)
        config.Save(ConfigurationSaveMode.Modified)
    End Sub

    ''' <summary>
    ''' The entry is replaced rather than renamed in place. An unchanged name returns at once, and
    ''' an unknown old name leaves the file untouched.
    ''' </summary>
    Public Sub appUserEditName(ByVal oldUserName As String, ByVal newUserName As String)
        '############################################################
        ' edit the UserName of a Users Setting
        '############################################################
        If (oldUserName = newUserName) Then Exit Sub
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        If usersSection.Users(oldUserName) IsNot Nothing Then
            ' Password and Salt are copied unchanged, so the stored hash still matches its salt
            ' under the new name. The parameterless constructor is used, not the one appUserAdd
            ' passes a password to.
            Dim newUser As New clsUserObject
            newUser.Name = newUserName
            newUser.Password = usersSection.Users(oldUserName).Password
            newUser.Salt = usersSection.Users(oldUserName).Salt
            newUser.Profile = usersSection.Users(oldUserName).Profile
            ' The old entry is removed before the new one is added, and only then is the file
            ' saved once.
            usersSection.Users.Remove(oldUserName)
            usersSection.Users.Add(newUser)
            config.Save(ConfigurationSaveMode.Modified)
        End If
    End Sub

    ''' <summary>
    ''' Writes newUserPass into Password exactly as given. The file is saved only when the entry
    ''' exists and the value actually differs.
    ''' </summary>
    Public Sub appUserEditPass(ByVal userName As String, ByVal newUserPass As String)
        '############################################################
        ' edit the userPass of a Users Setting
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        If usersSection.Users(userName) IsNot Nothing AndAlso usersSection.Users(userName).Password <> newUserPass Then
            usersSection.Users(userName).Password = newUserPass
            config.Save(ConfigurationSaveMode.Modified)
        End If
    End Sub

    ''' <summary>
    ''' Saves only when the user exists and the profile actually changes. An unknown name does
    ''' nothing and does not fall back to a default profile.
    ''' </summary>
    Public Sub appUserEditProfile(ByVal userName As String, ByVal newUserProfile As clsUserProfile.appUserProfiles)
        '############################################################
        ' edit the user profile
        '############################################################
        Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim usersSection As clsUserConfig = TryCast(config.GetSection(usersConfigSectionName), clsUserConfig)
        If usersSection.Users(userName) IsNot Nothing AndAlso usersSection.Users(userName).Profile <> newUserProfile Then
            usersSection.Users(userName).Profile = newUserProfile
            config.Save(ConfigurationSaveMode.Modified)
        End If
    End Sub

End Module

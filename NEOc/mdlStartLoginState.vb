Imports System.Configuration


''' <summary>
''' Keeps one value, the last user name that logged in, in the "StartLoginState" section of the
''' executable's own configuration file. Every call opens that file again, so nothing is cached
''' between calls here.
''' </summary>
Module mdlStartLoginState
    Friend Const startLoginStateConfigSectionName As String = "StartLoginState"

    ''' <summary>
    ''' Adds an empty section only when the file has none yet. A ConfigurationErrorsException while
    ''' opening or saving is caught and ignored, so the caller carries on and later lookups simply
    ''' find no section.
    ''' </summary>
    Friend Sub CreateStartLoginStateConfigSection()
        Try
            Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim settingsSection = New clsStartLoginStateConfig()
            If config.Sections(startLoginStateConfigSectionName) Is Nothing Then config.Sections.Add(startLoginStateConfigSectionName, settingsSection)
            settingsSection.SectionInformation.ForceSave = True
            config.Save(ConfigurationSaveMode.Modified)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    ''' <summary>
    ''' Call this once at startup, before the other two routines. It creates the section if needed
    ''' and then encrypts it with DPAPI, but only on Windows and only if it is not already
    ''' encrypted. Any failure is logged through Trace and never thrown, so startup continues with
    ''' the section left as it is.
    ''' </summary>
    Public Sub appStartLoginStateInit()
        '############################################################
        ' protects the Start-Login-State Section 
        '############################################################
        Try
            'create the section if first time
            CreateStartLoginStateConfigSection()
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            ' The file is opened again after CreateStartLoginStateConfigSection, so this object
            ' reflects what was actually written.
            Dim startLoginStateSection As clsStartLoginStateConfig = config.GetSection(startLoginStateConfigSectionName)
            ' The section can be Nothing here when the create step failed with a
            ' ConfigurationErrorsException.
            If startLoginStateSection Is Nothing Then Exit Sub

            ' DPAPI protection exists only on Windows; elsewhere saving a protected section drops the file's sections.
            If Not startLoginStateSection.SectionInformation.IsProtected AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then
                startLoginStateSection.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                startLoginStateSection.SectionInformation.ForceSave = True
                config.Save(ConfigurationSaveMode.Full)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("StartLoginState section could not be protected: " & ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Stores the name trimmed, so " bob " is saved as "bob". A Nothing name becomes an empty
    ''' string, which clears the stored value. Any exception is ignored, so a failed write leaves
    ''' the previous name in place.
    ''' </summary>
    Public Sub appStartLoginStateSaveLastUser(ByVal userName As String)
        Try
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim section As clsStartLoginStateConfig = TryCast(config.GetSection(startLoginStateConfigSectionName), clsStartLoginStateConfig)
            If section Is Nothing Then Exit Sub

            section.LastUserLogged = (If(userName, String.Empty)).Trim()
            section.SectionInformation.ForceSave = True
            config.Save(ConfigurationSaveMode.Modified)
            ' Refreshing the section makes later ConfigurationManager reads in this process pick
            ' up the new value rather than a cached one.
            ConfigurationManager.RefreshSection(startLoginStateConfigSectionName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every path returns a string and never Nothing. A missing section, an unset value or any
    ''' exception gives "". A stored value is trimmed the same way the save routine trims it.
    ''' </summary>
    Public Function appStartLoginStateGetLastUser() As String
        Try
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim section As clsStartLoginStateConfig = TryCast(config.GetSection(startLoginStateConfigSectionName), clsStartLoginStateConfig)
            If section Is Nothing Then
                Return String.Empty
            End If

            Return (If(section.LastUserLogged, String.Empty)).Trim()
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


End Module

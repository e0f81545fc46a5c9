' Keeps the name of the last logged-in user in an encrypted "StartLoginState" section of the
' executable's configuration file. appStartLoginStateInit creates and protects the section. The
' save and get routines then write or read LastUserLogged. The public routines swallow all
' exceptions, so callers never see one from here.
Imports System.Configuration

Module mdlStartLoginState

    Friend Const startLoginStateConfigSectionName As String = "StartLoginState"

    Friend Sub CreateStartLoginStateConfigSection()
        Try
            ' The section is added only when none exists under this name. ForceSave writes it even
            ' when unchanged, and a ConfigurationErrorsException is swallowed.
            Dim section As clsStartLoginStateConfig = New clsStartLoginStateConfig()
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            If (config.Sections(startLoginStateConfigSectionName) Is Nothing) Then
                config.Sections.Add(startLoginStateConfigSectionName, section)
            End If
            section.SectionInformation.ForceSave = True
            config.Save(ConfigurationSaveMode.Modified)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    Public Sub appStartLoginStateInit()
        Try
            Dim config As Configuration
            Dim section As clsStartLoginStateConfig
            'Create section if it don't exists yet
            CreateStartLoginStateConfigSection()
            'Check if section is protected and protect it if it isn't
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            section = CType(config.GetSection(startLoginStateConfigSectionName), clsStartLoginStateConfig)
            ' When the section cannot be read as clsStartLoginStateConfig, protection is skipped
            ' without error.
            If section Is Nothing Then Exit Sub
            With section
                If Not .SectionInformation.IsProtected Then
                    ' The section is encrypted with the Windows DPAPI provider, and Full mode
                    ' writes every setting of the section.
                    .SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                    .SectionInformation.ForceSave = True
                    config.Save(ConfigurationSaveMode.Full)
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    Public Sub appStartLoginStateSaveLastUser(userName As String)
        Try
            Dim config As Configuration
            Dim section As clsStartLoginStateConfig
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            section = TryCast(config.GetSection(startLoginStateConfigSectionName), clsStartLoginStateConfig)
            If section Is Nothing Then Exit Sub

            ' A null name is stored as an empty string and surrounding spaces are trimmed, so "
            ' admin " is saved as "admin".
            section.LastUserLogged = If(userName, String.Empty).Trim
            section.SectionInformation.ForceSave = True
            config.Save(ConfigurationSaveMode.Modified)
            ' RefreshSection drops the cached copy, so later ConfigurationManager reads in this
            ' process see the saved value.
            ConfigurationManager.RefreshSection(startLoginStateConfigSectionName)
        Catch ex As Exception
        End Try
    End Sub

    Public Function appStartLoginStateGetLastUser() As String
        Try
            Dim config As Configuration
            Dim section As clsStartLoginStateConfig
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            section = TryCast(config.GetSection(startLoginStateConfigSectionName), clsStartLoginStateConfig)
            If section Is Nothing Then
                Return String.Empty
            End If
            ' A missing section, a missing value or any exception all yield an empty string, so
            ' callers need only one check for "no previous user".
            Return If(section.LastUserLogged, String.Empty).Trim
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

End Module

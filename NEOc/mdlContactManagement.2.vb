' Stores contacts in a custom "Contacts" section of the executable's configuration file and keeps
' that section encrypted on disk. appContactsInit creates the section when it is absent and then
' protects it. The add, delete, rename and existence routines each reopen the configuration, find
' contacts by name in the section's Contacts collection, and save only the settings that changed.
Imports System.Configuration

Module mdlContactManagement

    Friend Const contactsConfigSectionName As String = "Contacts"

    Friend Sub CreateContactsConfigSection()
        Try
            ' The empty clsContactConfig section is registered only when no section of that name
            ' exists yet. ForceSave makes the save write the section even when nothing in it
            ' changed. A ConfigurationErrorsException is swallowed, so callers carry on with
            ' whatever section is already in the file.
            Dim section As clsContactConfig = New clsContactConfig()
            Dim config As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            If (config.Sections(contactsConfigSectionName) Is Nothing) Then
                config.Sections.Add(contactsConfigSectionName, section)
            End If
            section.SectionInformation.ForceSave = True
            config.Save(ConfigurationSaveMode.Modified)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    Public Sub appContactsInit()
        Try
            Dim config As Configuration
            Dim section As Object
            'Create section if it don't exists yet
            CreateContactsConfigSection()
            'Check if section is protected and protect it if it isn't
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            ' The configuration is reopened after creation so the section read here matches what
            ' was just saved.
            section = CType(config.GetSection(contactsConfigSectionName), clsContactConfig)
            With section
                ' ProtectSection encrypts the section with the Windows DPAPI provider, and Full
                ' mode writes every setting of the section. Any failure is only traced and is not
                ' rethrown.
                If Not .SectionInformation.IsProtected Then
                    .SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                    .SectionInformation.ForceSave = True
                    config.Save(ConfigurationSaveMode.Full)
                End If
            End With
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("Contacts section could not be protected: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The contact name is the lookup key, the same key that the delete and rename routines use.
    ''' </summary>
    Public Function appContactExists(contactName As String) As Boolean
        Dim config As Configuration
        Dim section As clsContactConfig
        config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        section = TryCast(config.GetSection(contactsConfigSectionName), clsContactConfig)
        If section.Contacts(contactName) IsNot Nothing Then
            appContactExists = True
        Else
            appContactExists = False
        End If
    End Function

    Public Sub appContactDelete(contactName As String)
        Dim config As Configuration
        Dim section As clsContactConfig
        config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        section = TryCast(config.GetSection(contactsConfigSectionName), clsContactConfig)
        section.Contacts.Remove(contactName)
        config.Save(ConfigurationSaveMode.Modified)
    End Sub

    Public Sub appContactAdd(contactName As String, company As String, address As String, email As String, telephone As String)
        Dim config As Configuration
        Dim section As clsContactConfig
        Dim element As clsContactObject
        config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        section = TryCast(config.GetSection(contactsConfigSectionName), clsContactConfig)
        element = New clsContactObject(contactName, company, address, email, telephone)
        section.Contacts.Add(element)
        config.Save(ConfigurationSaveMode.Modified)
    End Sub

    Public Sub appContactEditName(oldContactName As String, newContactName As String)
        Dim config As Configuration
        Dim section As clsContactConfig
        Dim oldElement As clsContactObject
        Dim newElement As clsContactObject
        ' Renaming to the same name does nothing, and the file is also left unchanged when the old
        ' name is not found.
        If oldContactName <> newContactName Then
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            section = TryCast(config.GetSection(contactsConfigSectionName), clsContactConfig)
            oldElement = section.Contacts(oldContactName)
            If oldElement IsNot Nothing Then
                ' Contacts are found by name, so a rename builds a new element carrying the old
                ' company, address, email and telephone. It then removes the old entry and adds
                ' the new one before a single save.
                newElement = New clsContactObject
                newElement.Name = newContactName
                newElement.Company = section.Contacts(oldContactName).Company
                newElement.Address = section.Contacts(oldContactName).Address
                newElement.eMail = section.Contacts(oldContactName).eMail
                newElement.Telephone = section.Contacts(oldContactName).Telephone
                section.Contacts.Remove(oldContactName)
                section.Contacts.Add(newElement)
                config.Save(ConfigurationSaveMode.Modified)
            End If
        End If
    End Sub

End Module

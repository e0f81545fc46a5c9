Imports System.Configuration

''' <summary>
''' Contacts live in a "Contacts" section of the executable's configuration file. The section is
''' encrypted with the DPAPI provider.
''' </summary>
Module mdlContactManagement

    Friend Const contactsConfigSectionName As String = "Contacts"

    ''' <summary>
    ''' The section is added only when absent. A ConfigurationErrorsException, e.g. when the file
    ''' cannot be written, is swallowed and leaves the section missing.
    ''' </summary>
    Friend Sub CreateContactsConfigSection()
        Try
            Dim ContactsConfig As New clsContactConfig
            Dim Config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            ' Only a new section is saved: Mono writes a section read here, unchanged, without its entries.
            If Config.Sections(contactsConfigSectionName) IsNot Nothing Then Exit Sub
            Config.Sections.Add(contactsConfigSectionName, ContactsConfig)
            ContactsConfig.SectionInformation.ForceSave = True
            Config.Save(ConfigurationSaveMode.Modified)
        Catch ex As ConfigurationErrorsException
        End Try
    End Sub

    ''' <summary>
    ''' This must run before the other contact routines. They use the section without checking for
    ''' Nothing, so a missing section makes them raise NullReferenceException.
    ''' </summary>
    Public Sub appContactsInit()
        Try
            'This workaround allows to setup properly encrypted configuration sections.
            'NOTE: The parent class that instantiates the section collection has to be properly tagged with the [ConfigurationCollection(...)] attribute to avoid breaking the profiles GUI.
            CreateContactsConfigSection()
            Dim Config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim ContactsConfig As Object = CType(Config.GetSection(contactsConfigSectionName), clsContactConfig)
            ' DPAPI protection exists only on Windows; elsewhere saving a protected section drops the file's sections.
            If Not ContactsConfig.SectionInformation.IsProtected AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT Then
                ' Protection is applied once. A full save then writes the whole section back
                ' encrypted.
                ContactsConfig.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                ContactsConfig.SectionInformation.ForceSave = True
                Config.Save(ConfigurationSaveMode.Full)
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError("Contacts section could not be protected: " & ex.ToString())
        End Try
    End Sub

    Public Function appContactExists(ByVal contactName As String) As Boolean
        Dim Config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).GetSection(contactsConfigSectionName) 'Added contacts Section
        Dim ContactsConfig As clsContactConfig = TryCast(Config, clsContactConfig) 'Cast it to Contacts Config Section

        If Not ContactsConfig.Contacts(contactName) Is Nothing Then Return True
        Return False
    End Function

    Public Sub appContactDelete(ByVal contactName As String)
        Dim mainConfig As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

        Dim Config = mainConfig.GetSection(contactsConfigSectionName) 'Added contacts Section
        Dim ContactsConfig As clsContactConfig = TryCast(Config, clsContactConfig) 'Cast it to Contacts Config Section

        ' The change is only in memory until the save below writes it to the file.
        ContactsConfig.Contacts.Remove(contactName)
        mainConfig.Save(ConfigurationSaveMode.Full)     ' Mono writes a removal alone only with Full
    End Sub

    Public Sub appContactAdd(ByVal contactName As String, ByVal company As String, ByVal address As String, ByVal email As String, ByVal telephone As String)
        Dim MainConfig As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim Config = MainConfig.GetSection(contactsConfigSectionName) 'Added contacts Section
        Dim ContactsConfig As clsContactConfig = TryCast(Config, clsContactConfig) 'Cast it to Contacts Config Section
        Dim CurrentContact As New clsContactObject(contactName, company, address, email, telephone)
        ContactsConfig.Contacts.Add(CurrentContact)
        MainConfig.Save(ConfigurationSaveMode.Modified)
    End Sub

    ''' <summary>
    ''' A rename copies the old fields into a new object, removes the old entry, then adds the new
    ''' one. It does nothing when the names are equal or the old name is not found.
    ''' </summary>
    Public Sub appContactEditName(ByVal oldContactName As String, ByVal newContactName As String)
        If Not oldContactName = newContactName Then
            Dim MainConfig As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim Config = MainConfig.GetSection(contactsConfigSectionName) 'Added contacts Section
            Dim ContactsConfig As clsContactConfig = TryCast(Config, clsContactConfig) 'Cast it to Contacts Config Section

            If Not ContactsConfig.Contacts(oldContactName) Is Nothing Then
                Dim CurrentContact As New clsContactObject()
                CurrentContact.Name = newContactName
                CurrentContact.Company = ContactsConfig.Contacts(oldContactName).Company
                CurrentContact.Address = ContactsConfig.Contacts(oldContactName).Address
                CurrentContact.eMail = ContactsConfig.Contacts(oldContactName).eMail
                CurrentContact.Telephone = ContactsConfig.Contacts(oldContactName).Telephone
                ContactsConfig.Contacts.Remove(oldContactName)
                ContactsConfig.Contacts.Add(CurrentContact)
                MainConfig.Save(ConfigurationSaveMode.Modified)
            End If
        End If
    End Sub

End Module

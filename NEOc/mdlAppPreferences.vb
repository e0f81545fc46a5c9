Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports NEOc.My.Resources

Module mdlAppPreferences

    ''' <summary>
    ''' Kept at module level, so the last export folder lasts until the application exits.
    ''' </summary>
    Private _preferencesFilesDir As String = DEFAULT_APP_FILES_FULLPATH

    ''' <summary>
    ''' Carga la configuración guardada de la lista de usuarios
    ''' </summary>
    Friend Sub hGui_PrefsRequestUsers()
        ' TryCast yields Nothing if the "Users" section is missing or of another type, and the
        ' loop then throws, so the section must exist. The numbers shown are 1-based list
        ' positions, not stored identifiers.
        Dim userSetting As clsUserConfig = TryCast(ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).GetSection("Users"), clsUserConfig)
        clsNEOcGUI.frmMain.frmPreferences.pClearItemList()
        For iInd As Integer = 0 To userSetting.Users.Count - 1
            clsNEOcGUI.frmMain.frmPreferences.pAddUserEntry((iInd + 1).ToString, userSetting.Users.Item(iInd).Name, clsUserProfile.fsGetProfileName(userSetting.Users.Item(iInd).Profile), userSetting.Users.Item(iInd).Password)
        Next iInd
        clsNEOcGUI.frmMain.frmPreferences.pClearEditRow()
    End Sub

    ''' <summary>
    ''' Carga la configuración guardada de la lista de contactos
    ''' </summary>
    Friend Sub hGui_PrefsRequestContactInfo()
        ' The "Contacts" section must exist and be a clsContactConfig, or the loop throws.
        ' Numbering is 1-based by position.
        Dim contactSetting As clsContactConfig = TryCast(ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).GetSection("Contacts"), clsContactConfig)
        clsNEOcGUI.frmMain.frmPreferences.pClearItemList()
        For iInd As Integer = 0 To contactSetting.Contacts.Count - 1
            clsNEOcGUI.frmMain.frmPreferences.pAddContactEntry((iInd + 1).ToString, contactSetting.Contacts.Item(iInd).Name, contactSetting.Contacts.Item(iInd).Company, contactSetting.Contacts.Item(iInd).Address, contactSetting.Contacts.Item(iInd).eMail, contactSetting.Contacts.Item(iInd).Telephone)
        Next iInd
        clsNEOcGUI.frmMain.frmPreferences.pClearEditRow()
    End Sub

    ''' <summary>
    ''' Carga la configuración guardada de los idiomas
    ''' </summary>
    Friend Sub hGui_PrefsRequestLanguages()
        Dim previousCulture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Dim es_ES_Text As String = String.Empty
        Dim en_EN_Text As String = String.Empty
        Dim fr_FR_Text As String = String.Empty
        Dim de_DE_Text As String = String.Empty
        Dim it_IT_Text As String = String.Empty
        Dim tr_TR_Text As String = String.Empty
        Dim sk_SK_Text As String = String.Empty
        Dim ru_RU_Text As String = String.Empty
        Dim es_ES_ComboText As String = String.Empty
        Dim en_US_ComboText As String = String.Empty
        Dim fr_FR_ComboText As String = String.Empty
        Dim de_DE_ComboText As String = String.Empty
        Dim it_IT_ComboText As String = String.Empty
        Dim tr_TR_ComboText As String = String.Empty
        Dim sk_SK_ComboText As String = String.Empty
        Dim ru_RU_ComboText As String = String.Empty
        ' Each resource property is looked up in the current UI culture, so switching it here
        ' gives every language's name written in that language itself.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("es-ES")
        es_ES_Text = Español
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
        en_EN_Text = Ingles
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("fr-FR")
        fr_FR_Text = Frances
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
        de_DE_Text = Aleman
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("it-IT")
        it_IT_Text = Italiano
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("tr-TR")
        tr_TR_Text = Turco
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("sk-SK")
        sk_SK_Text = Eslovaco
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("ru-RU")
        ru_RU_Text = Ruso
        ' The previous culture has to be restored before the texts below are built, because the
        ' bracketed part must come out in the interface's current language. hGui_PrefsSetLanguage
        ' depends on finding that part.
        Thread.CurrentThread.CurrentUICulture = previousCulture
        es_ES_ComboText = es_ES_Text & " (" & Español & ")"
        en_US_ComboText = en_EN_Text & " (" & Ingles & ")"
        fr_FR_ComboText = fr_FR_Text & " (" & Frances & ")"
        de_DE_ComboText = de_DE_Text & " (" & Aleman & ")"
        it_IT_ComboText = it_IT_Text & " (" & Italiano & ")"
        tr_TR_ComboText = tr_TR_Text & " (" & Turco & ")"
        sk_SK_ComboText = sk_SK_Text & " (" & Eslovaco & ")"
        ru_RU_ComboText = ru_RU_Text & " (" & Ruso & ")"
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("1", es_ES_ComboText)
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("2", en_US_ComboText)
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("3", fr_FR_ComboText)
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("4", de_DE_ComboText)
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("5", it_IT_ComboText)
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("6", tr_TR_ComboText)
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("7", sk_SK_ComboText)
        clsNEOcGUI.frmMain.frmPreferences.pAddLangEntry("8", ru_RU_ComboText)
        ' A language value outside these eight leaves no entry selected.
        Select Case mdlMain.Language
            Case "es-ES"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("1", es_ES_ComboText)
            Case "en-US"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("2", en_US_ComboText)
            Case "fr-FR"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("3", fr_FR_ComboText)
            Case "de-DE"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("4", de_DE_ComboText)
            Case "it-IT"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("5", it_IT_ComboText)
            Case "tr-TR"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("6", tr_TR_ComboText)
            Case "sk-SK"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("7", sk_SK_ComboText)
            Case "ru-RU"
                clsNEOcGUI.frmMain.frmPreferences.pAddLangSelected("8", ru_RU_ComboText)
        End Select
    End Sub

    ''' <summary>
    ''' Carga la configuración guardada de los formatos de fecha
    ''' </summary>
    Friend Sub hGui_PrefsRequestDateFormats()
        clsNEOcGUI.frmMain.frmPreferences.pClearItemList()
        ' Formats are shown in lower case. hGui_PrefsSetDateFormat maps them back, because in .NET
        ' patterns "MM" is the month and "mm" the minutes, so the lower-case text must never be
        ' stored.
        clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatEntry("1", "dd/MM/yyyy".ToLower)
        clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatEntry("2", "MM/dd/yyyy".ToLower)
        clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatEntry("3", "yyyy/MM/dd".ToLower)
        clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatEntry("4", "yyyy/dd/MM".ToLower)
        ' The stored value is compared case-sensitively. A value not among the four leaves nothing
        ' selected.
        Select Case mdlMain.DateFormat
            Case "dd/MM/yyyy"
                clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatSelected("1", mdlMain.DateFormat.ToLower)
            Case "MM/dd/yyyy"
                clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatSelected("2", mdlMain.DateFormat.ToLower)
            Case "yyyy/MM/dd"
                clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatSelected("3", mdlMain.DateFormat.ToLower)
            Case "yyyy/dd/MM"
                clsNEOcGUI.frmMain.frmPreferences.pAddDateFormatSelected("4", mdlMain.DateFormat.ToLower)
        End Select
    End Sub

    ''' <summary>
    ''' Añade un usuario con los datos suministrados
    ''' </summary>
    ''' <param name="name">Nombre del usuario</param>
    ''' <param name="profile">Perfil del usuario</param>
    ''' <param name="pass1">Contraseña del usuario</param>
    ''' <param name="pass2">Repetición de la contraseña del usuario</param>
    Friend Sub hGui_PrefsAddUser(ByVal name As String, ByVal profile As String, ByVal pass1 As String, ByVal pass2 As String)
        If name Is Nothing OrElse name = String.Empty Then
            'El usuario no tiene Nombre de usuario, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioVacio, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If mdlUserManagement.appUserExists(name) Then
            'El usuario ya existe, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioYaExiste, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If clsUserProfile.fsGetProfileValue(profile) = clsUserProfile.appUserProfiles.Undefined Then
            'El usuario no tiene perfil válido, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorPerfilIncorrecto, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        ' Only equality is checked, so two empty passwords count as a match.
        If pass1 <> pass2 Then
            'Las contraseñas no coinciden, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorContraseñaNoCoincide, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        mdlUserManagement.appUserAdd(name, pass1, clsUserProfile.fsGetProfileValue(profile))
        'Recargamos los usuarios
        hGui_PrefsRequestUsers()
    End Sub

    ''' <summary>
    ''' Borra un usuario con los datos suministrados
    ''' </summary>
    ''' <param name="name">Nombre del usuario</param>
    Friend Sub hGui_PrefsDeleteUser(ByVal name As String)
        If name Is Nothing OrElse name = String.Empty Then
            'El usuario no tiene Nombre de usuario, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioVacio, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If Not mdlUserManagement.appUserExists(name) Then
            'El usuario no existe, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorUsuarioNoExiste, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        'Verificamos que el usuario a borrar no sea el quien esta en ese momento conectado
        If name = My.User.Name Then
            'El usuario es el que esta en ese momento conectado, aviso y salimos
            clsNEOcGUI.foShowOkDialog(ErrorBorrarUsuarioActivo, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        'Verificamos que el usuario activo tenga perfil suficiente para modificar
        Dim iPerfil As clsUserProfile.appUserProfiles = DirectCast(My.User.CurrentPrincipal, clsIPrincipal).GetRole.Level
        Dim iLevel As clsUserProfile.appUserProfiles = mdlUserManagement.appUserGetProfile(name)
        'Si el perfil es de un nivel superior da un aviso y salimos
        If iPerfil > iLevel Then
            clsNEOcGUI.foShowOkDialog(ErrorBorrarUsuarioPerfilMasAlto, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        'Confirmación de que se desea borrar
        Dim dRes As DialogResult = clsNEOcGUI.foShowYesNoDialog(ConfirmacionBorrarUsuario, STR_APP_NAME, clsFrmDialog.Image.Question, String.Empty, False, False, String.Empty, False)
        If dRes <> DialogResult.Yes Then
            'Si no es una confirmación afirmativa salimos
            Return
        End If
        mdlUserManagement.appUserDelete(name)
        'Recargamos los usuarios
        hGui_PrefsRequestUsers()
    End Sub

    ''' <summary>
    ''' Edita un usuario con los datos suministrados
    ''' </summary>
    ''' <param name="currentName"> Nombre del usuario a editar</param>
    ''' <param name="name">Nuevo nombre del usuario</param>
    ''' <param name="profile">Nuevo Perfil del usuario</param>
    ''' <param name="pass1">Nueva contraseña del usuario</param>
    ''' <param name="pass2">Repetición de la nueva contraseña del usuario</param>
    Friend Sub hGui_PrefsEditUser(ByVal currentName As String, ByVal name As String, ByVal profile As String, ByVal pass1 As String, ByVal pass2 As String)
        'Verificamos que el usuario activo tenga perfil suficiente para modificar
        Dim iPerfil As clsUserProfile.appUserProfiles = DirectCast(My.User.CurrentPrincipal, clsIPrincipal).GetRole.Level
        ' The check uses the stored profile of currentName and runs before the new values are
        ' validated. As with delete, equal levels are allowed.
        Dim iLevel As clsUserProfile.appUserProfiles = mdlUserManagement.appUserGetProfile(currentName)
        'Si el perfil es de un nivel superior da un aviso y salimos
        If iPerfil > iLevel Then
            clsNEOcGUI.foShowOkDialog(ErrorEditarUsuarioPerfilMasAlto, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If name Is Nothing OrElse name = String.Empty Then
            'El usuario no tiene Nombre de usuario, da error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioVacio, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If clsUserProfile.fsGetProfileValue(profile) = clsUserProfile.appUserProfiles.Undefined Then
            'El usuario no tiene perfil válido, da error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorPerfilIncorrecto, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If pass1 <> pass2 Then
            'Las contraseñas no coinciden, salimos
            clsNEOcGUI.foShowOkDialog(ErrorContraseñaNoCoincide, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        ' The rename runs first and currentName follows it, so the profile and password calls
        ' address the entry under its new name.
        If currentName <> name Then
            mdlUserManagement.appUserEditName(currentName, name)
            currentName = name
        End If
        mdlUserManagement.appUserEditProfile(currentName, clsUserProfile.fsGetProfileValue(profile))
        mdlUserManagement.appUserEditPass(currentName, pass1)
        'Recargamos los usuarios
        hGui_PrefsRequestUsers()
    End Sub

    ''' <summary>
    ''' Añade un contacto con los datos suministrados
    ''' </summary>
    ''' <param name="name">Nombre del contacto</param>
    ''' <param name="company">Compañía del contacto</param>
    ''' <param name="address">Dirección del contacto</param>
    ''' <param name="email">Correo electrónico del contacto</param>
    ''' <param name="telephone">Número de teléfono del contacto</param>
    Friend Sub hGui_PrefsAddContactInfo(ByVal name As String, ByVal company As String, ByVal address As String, ByVal email As String, ByVal telephone As String)
        If name Is Nothing OrElse name = String.Empty Then
            'El contacto no tiene Nombre/Apellido, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioVacio, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If mdlContactManagement.appContactExists(name) Then
            'El contacto ya existe, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioYaExiste, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        mdlContactManagement.appContactAdd(name, company, address, email, telephone)
        'Recargamos los contactos
        hGui_PrefsRequestContactInfo()
    End Sub

    ''' <summary>
    ''' Borra un contacto con los datos suministrados
    ''' </summary>
    ''' <param name="name">Nombre de contacto a borrar</param>
    Friend Sub hGui_PrefsDeleteContactInfo(ByVal name As String)
        If name Is Nothing OrElse name = String.Empty Then
            'El contacto no tiene Nombre/Apellido, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioVacio, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        If Not mdlContactManagement.appContactExists(name) Then
            'El contacto no existe, error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorUsuarioNoExiste, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        'Confirmación de que se desea borrar
        Dim dRes As DialogResult = clsNEOcGUI.foShowYesNoDialog(ConfirmacionBorrarInfoContacto, STR_APP_NAME, clsFrmDialog.Image.Question, String.Empty, False, False, String.Empty, False)
        If dRes = DialogResult.Yes Then
            mdlContactManagement.appContactDelete(name)
            'Recargamos los contactos
            hGui_PrefsRequestContactInfo()
        End If
    End Sub

    ''' <summary>
    ''' Edita un contacto con los datos suministrados
    ''' </summary>
    ''' <param name="currentName">Nombre actual del contacto a editar</param>
    ''' <param name="name">Nuevo Nombre del contacto</param>
    ''' <param name="company">Nueva compañía del contacto</param>
    ''' <param name="address">Nueva dirección del contacto</param>
    ''' <param name="email">Nuevo correo electrónico del contacto</param>
    ''' <param name="telephone">Número de teléfono del contacto</param>
    Friend Sub hGui_PrefsEditContactInfo(ByVal currentName As String, ByVal name As String, ByVal company As String, ByVal address As String, ByVal email As String, ByVal telephone As String)
        If name Is Nothing OrElse name = String.Empty Then
            'El contacto no tiene Nombre, da error y salimos
            clsNEOcGUI.foShowOkDialog(ErrorNombreUsuarioVacio, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            Return
        End If
        ' The rename runs first, so the remaining fields are passed under the new name.
        If currentName <> name Then
            mdlContactManagement.appContactEditName(currentName, name)
            currentName = name
        End If
        mdlContactManagement.appContactDelete(currentName)
        mdlContactManagement.appContactAdd(currentName, company, address, email, telephone)
        'Recargamos los contactos
        hGui_PrefsRequestContactInfo()
    End Sub

    ''' <summary>
    ''' Establece el idioma para la GUI
    ''' </summary>
    Friend Sub hGui_PrefsSetLanguage(ByVal lang As String)
        Dim language As String = String.Empty
        ' The entry text holds the native name followed by the name in the current interface
        ' language in brackets, so the current-culture resource is found at least in the bracketed
        ' part. The first match wins, and text matching none falls back to "en-US". lang must not
        ' be Nothing.
        If lang.IndexOf(Español) >= 0 Then
            language = "es-ES"
        ElseIf lang.IndexOf(Ingles) >= 0 Then
            language = "en-US"
        ElseIf lang.IndexOf(Frances) >= 0 Then
            language = "fr-FR"
        ElseIf lang.IndexOf(Aleman) >= 0 Then
            language = "de-DE"
        ElseIf lang.IndexOf(Italiano) >= 0 Then
            language = "it-IT"
        ElseIf lang.IndexOf(Turco) >= 0 Then
            language = "tr-TR"
        ElseIf lang.IndexOf(Eslovaco) >= 0 Then
            language = "sk-SK"
        ElseIf lang.IndexOf(Ruso) >= 0 Then
            language = "ru-RU"
        Else
            language = "en-US"
        End If
        Dim appSettings As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        ' Item returns Nothing for a missing key, so the "Language" key must exist in appSettings
        ' or .Value throws. A value equal to the stored one applies no change.
        If language = appSettings.AppSettings.Settings.Item("Language").Value Then
            'El idioma seleccionado es el mismo, salimos sin hacer nada
            Return
        End If
        pChangeGUILanguage(language)
    End Sub

    ''' <summary>
    ''' Establece el formato de fecha para la GUI
    ''' </summary>
    ''' <param name="df">Formato de fecha seleccionado</param>
    Friend Sub hGui_PrefsSetDateFormat(ByVal df As String)
        Dim dateFormat As String = String.Empty
        ' The list passes the lower-case text. Any other value falls back to "MM/dd/yyyy".
        Select Case df
            Case "dd/MM/yyyy".ToLower
                dateFormat = "dd/MM/yyyy"
            Case "MM/dd/yyyy".ToLower
                dateFormat = "MM/dd/yyyy"
            Case "yyyy/MM/dd".ToLower
                dateFormat = "yyyy/MM/dd"
            Case "yyyy/dd/MM".ToLower
                dateFormat = "yyyy/dd/MM"
            Case Else
                dateFormat = "MM/dd/yyyy"
        End Select
        Dim appSettings As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        ' The "DateFormat" key must exist in appSettings. An unchanged format is not reapplied.
        If dateFormat = appSettings.AppSettings.Settings.Item("DateFormat").Value Then
            'El formato seleccionado es el mismo, salimos sin hacer nada
            Return
        End If
        pChangeGUIDateFormat(dateFormat)
    End Sub

    ''' <summary>
    ''' Exporta las preferencias de la aplicación a un archivo
    ''' </summary>
    Friend Sub hGui_ExportPreferences()
        ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        Dim binContent As New MemoryStream
        Dim fsOut As FileStream = Nothing
        Dim prefs As sAppPrefs = New sAppPrefs
        Dim prefsSFD As New SaveFileDialog()
        prefsSFD.InitialDirectory = _preferencesFilesDir
        prefsSFD.Filter = ArchivosDePreferencias & " (*." & EXTENSION_FILE_PREFERENCES & ")|*." & EXTENSION_FILE_PREFERENCES & "|" & TodosLosArchivos & " (*.*)|*.*"
        prefsSFD.AddExtension = True
        Dim dRes As DialogResult = prefsSFD.ShowDialog()
        If dRes = DialogResult.OK Then
            ' Only a confirmed save moves the starting folder used by later export and import
            ' dialogs.
            _preferencesFilesDir = Path.GetDirectoryName(prefsSFD.FileName)
            'Leo las preferencias actuales
            If fbReadPrefs(prefs) Then
                Dim bf As New BinaryFormatter
                binContent = New MemoryStream
                bf.Serialize(binContent, prefs)
                ' VB array bounds are upper indices, so a 120-byte stream gives indices 0 to 119
                ' and exactly Length elements.
                Dim binContentBytes(CInt(binContent.Length - 1)) As Byte
                ' Serialize leaves the position at the end of the stream. Without rewinding, Read
                ' would copy no bytes.
                binContent.Position = 0
                binContent.Read(binContentBytes, 0, CInt(binContent.Length))
                ' Import builds clsCrypt from the same "adslt" setting. A file encrypted under
                ' another value fails to decrypt or deserialize and is reported as not valid.
                Dim cr As New clsCrypt(ConfigurationManager.AppSettings("adslt"))
                binContentBytes = cr.EncryptDataBytes(binContentBytes)
                Try
                    ' FileMode.Create truncates an existing file of the same name.
                    fsOut = New FileStream(prefsSFD.FileName, FileMode.Create)
                    fsOut.Write(binContentBytes, 0, binContentBytes.Length)
                Catch ex As Exception
                    clsNEOcGUI.foShowOkDialog(ErrorExportandoArchivoPreferencias, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
                End Try
                If fsOut IsNot Nothing Then fsOut.Close()
                If binContent IsNot Nothing Then binContent.Close()
            Else
                'No he conseguido leer las preferencias, da error
                clsNEOcGUI.foShowOkDialog(ErrorLeyendoPreferencias, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
            End If
        End If
        prefsSFD.Dispose()
    End Sub

    ''' <summary>
    ''' Importa las preferencias de un archivo asignándolas a la aplicación
    ''' </summary>
    Friend Sub hGui_ImportPreferences()
        Dim prefsA As sAppPrefs = New sAppPrefs
        Dim prefsB As sAppPrefs = New sAppPrefs
        Dim binContent As New MemoryStream
        Dim prefsOFD As New OpenFileDialog
        prefsOFD.InitialDirectory = _preferencesFilesDir
        prefsOFD.Filter = ArchivosDePreferencias & " (*." & EXTENSION_FILE_PREFERENCES & ")|*." & EXTENSION_FILE_PREFERENCES & "|" & TodosLosArchivos & " (*.*)|*.*"
        prefsOFD.AddExtension = True
        Dim dRes As DialogResult = prefsOFD.ShowDialog()
        If dRes = DialogResult.OK AndAlso File.Exists(prefsOFD.FileName) Then
            dRes = clsNEOcGUI.foShowYesNoDialog(AvisoImportarPreferencias, STR_APP_NAME, clsFrmDialog.Image.Information, String.Empty, False, False, String.Empty, False)
            If dRes = DialogResult.Yes Then
                Try
                    Dim binContentBytes(-1) As Byte
                    binContentBytes = IO.File.ReadAllBytes(prefsOFD.FileName)
                    Dim cr As New clsCrypt(ConfigurationManager.AppSettings("adslt"))
                    binContentBytes = cr.DecryptDataBytes(binContentBytes)
                    Dim bf As New BinaryFormatter
                    ' The binder has to be set before Deserialize. It rejects every type not
                    ' listed in clsPrefsBinder, and its SerializationException ends in the catch
                    ' below as ErrorFicheroNoValido.
                    bf.Binder = New clsPrefsBinder()
                    binContent = New MemoryStream(binContentBytes)
                    prefsA = DirectCast(bf.Deserialize(binContent), sAppPrefs)
                    binContent.Dispose()
                    'Leo las preferencias actuales
                    If Not fbReadPrefs(prefsB) Then
                        'No he conseguido leer las preferencias, da error y salimos
                        clsNEOcGUI.foShowOkDialog(ErrorLeyendoPreferencias, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
                        If Not fbWritePrefs(prefsB) Then
                            clsNEOcGUI.foShowOkDialog(ErrorEscribiendoPreferencias, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
                        End If
                    Else
                        'Reescribo las preferencias anteriores por las importadas
                        If fbWritePrefs(prefsA) Then
                            ' pRestartApp runs as DoWork on a thread-pool thread, so this method
                            ' returns before the restart begins. This happens only after the
                            ' imported preferences were written.
                            Dim restartWorker As New BackgroundWorker
                            AddHandler restartWorker.DoWork, AddressOf mdlMain.pRestartApp
                            restartWorker.RunWorkerAsync()
                        Else
                            clsNEOcGUI.foShowOkDialog(ErrorEscribiendoPreferencias, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
                        End If
                    End If
                Catch ex As Exception
                    clsNEOcGUI.foShowOkDialog(ErrorFicheroNoValido, STR_APP_NAME, clsFrmDialog.Image.Warning, String.Empty, False)
                End Try
            End If
        End If
        prefsOFD.Dispose()
    End Sub

    ''' <summary>
    ''' Función que lee las preferencias de la aplicación
    ''' </summary>
    ''' <param name="appPrefs">Estructura donde se almacena el contenido actual de las preferencias</param>
    ''' <returns>Si se ha leído exitosamente las preferencias</returns>
    Private Function fbReadPrefs(ByRef appPrefs As sAppPrefs) As Boolean
        fbReadPrefs = True
        ' Both arrays start empty rather than Nothing, so fbWritePrefs can read their Length when
        ' a section has no entries.
        ReDim appPrefs.Users(-1)
        ReDim appPrefs.Contacts(-1)
        Try
            Dim appSettings As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim contactSetting As clsContactConfig = CType(appSettings.GetSection("Contacts"), clsContactConfig)
            If contactSetting.Contacts.Count > 0 Then
                ReDim appPrefs.Contacts(contactSetting.Contacts.Count - 1)
                For iInd As Integer = 0 To contactSetting.Contacts.Count - 1
                    appPrefs.Contacts(iInd).Name = contactSetting.Contacts.Item(iInd).Name
                    appPrefs.Contacts(iInd).Company = contactSetting.Contacts.Item(iInd).Company
                    appPrefs.Contacts(iInd).Address = contactSetting.Contacts.Item(iInd).Address
                    appPrefs.Contacts(iInd).eMail = contactSetting.Contacts.Item(iInd).eMail
                    appPrefs.Contacts(iInd).Telephone = contactSetting.Contacts.Item(iInd).Telephone
                Next iInd
            End If
            Dim userSetting As clsUserConfig = CType(appSettings.GetSection("Users"), clsUserConfig)
            If userSetting.Users.Count > 0 Then
                ReDim appPrefs.Users(userSetting.Users.Count - 1)
                For iInd As Integer = 0 To userSetting.Users.Count - 1
                    appPrefs.Users(iInd).Name = userSetting.Users.Item(iInd).Name
                    appPrefs.Users(iInd).Password = userSetting.Users.Item(iInd).Password
                    appPrefs.Users(iInd).Profile = userSetting.Users.Item(iInd).Profile
                    appPrefs.Users(iInd).Salt = userSetting.Users.Item(iInd).Salt
                Next iInd
            End If
            ' These values come from the cached appSettings of ConfigurationManager, not from the
            ' Configuration opened above. fbWritePrefs refreshes that section after saving, so
            ' later reads see the written values.
            Dim appSettingsSection As NameValueCollection = ConfigurationManager.AppSettings
            appPrefs.Language = appSettingsSection("Language")
            appPrefs.DateFormat = appSettingsSection("DateFormat")
            appPrefs.TimeAutoUpdate = CBool(appSettingsSection("TimeAutoUpdate"))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Función que escribe las preferencias de la aplicación
    ''' </summary>
    ''' <param name="appPrefs">Estructura a guardar como contenido de las preferencias</param>
    ''' <returns>Si se ha escrito exitosamente las preferencias</returns>
    Private Function fbWritePrefs(ByVal appPrefs As sAppPrefs) As Boolean
        fbWritePrefs = True
        Try
            Dim appSettings As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            appSettings.AppSettings.Settings.Item("Language").Value = appPrefs.Language
            appSettings.AppSettings.Settings.Item("DateFormat").Value = appPrefs.DateFormat
            appSettings.AppSettings.Settings.Item("TimeAutoUpdate").Value = CStr(appPrefs.TimeAutoUpdate)
            ' appSettings are saved and refreshed before the user and contact sections are
            ' rebuilt. An exception after this line leaves the new language, date format and
            ' update flag on disk while the function returns False.
            appSettings.Save(ConfigurationSaveMode.Full)
            ConfigurationManager.RefreshSection("appSettings")

            Dim userSetting As clsUserConfig = CType(appSettings.GetSection("Users"), clsUserConfig)
            ' Clearing first makes an import replace every user instead of merging with those
            ' present.
            userSetting.Users.Clear()
            If appPrefs.Users.Length > 0 Then
                For Each user As sAppUsers In appPrefs.Users
                    Dim su As New clsUserObject(user.Name, user.Password, user.Profile)
                    su.Salt = user.Salt
                    userSetting.Users.Add(su)
                    ' The file is saved after each entry, so a failure partway keeps the entries
                    ' already added. Full: Mono's Modified would write the sections saved before
                    ' without their entries.
                    appSettings.Save(ConfigurationSaveMode.Full)
                Next
            End If

            Dim contactSetting As clsContactConfig = CType(appSettings.GetSection("Contacts"), clsContactConfig)
            ' As with users, imported contacts replace all existing ones.
            contactSetting.Contacts.Clear()
            If appPrefs.Contacts.Length > 0 Then
                For Each contact As sAppContacts In appPrefs.Contacts
                    Dim su As New clsContactObject(contact.Name, contact.Company, contact.Address, contact.eMail, contact.Telephone)
                    contactSetting.Contacts.Add(su)
                    appSettings.Save(ConfigurationSaveMode.Full)
                Next
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Limita los tipos que se pueden leer de un archivo de preferencias
    ''' </summary>
    Private NotInheritable Class clsPrefsBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Array types arrive as the element's full name followed by "[]", so each allowed type is
        ''' matched both as itself and as a one-dimensional array. The enum is listed because
        ''' sAppUsers.Profile is serialized with its type. Any other name throws.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each allowedType As Type In New Type() {GetType(sAppPrefs), GetType(sAppUsers), GetType(sAppContacts), GetType(clsUserProfile.appUserProfiles)}
                If typeName = allowedType.FullName Then Return allowedType
                If typeName = allowedType.FullName & "[]" Then Return allowedType.MakeArrayType()
            Next
            Throw New SerializationException(typeName)
        End Function
    End Class

    ''' <summary>
    ''' BinaryFormatter stores the full type names and field names. Renaming, moving or removing a
    ''' field or one of these structures stops files exported earlier from importing, and
    ''' clsPrefsBinder also matches on these full names.
    ''' </summary>
    <Serializable()>
    Private Structure sAppPrefs
        Dim Language As String
        Dim DateFormat As String
        Dim TimeAutoUpdate As Boolean
        Dim Users() As sAppUsers
        Dim Contacts() As sAppContacts
    End Structure

    <Serializable()>
    Private Structure sAppContacts
        Dim Name As String
        Dim Company As String
        Dim Address As String
        Dim eMail As String
        Dim Telephone As String
    End Structure

    <Serializable()>
    Private Structure sAppUsers
        Dim Name As String
        Dim Password As String
        Dim Profile As clsUserProfile.appUserProfiles
        Dim Salt As String
    End Structure

End Module

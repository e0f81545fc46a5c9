Imports FireBaseClient

''' <summary>
''' Login window. It checks local credentials first and tries a Firebase login only for e-mail-like
''' names that fail the local name check.
''' </summary>
Public Class clsFrmStart
    Private _dragging As Boolean
    Private _mousex As Integer
    Private _mousey As Integer

    Private _cloudModeOn As Boolean = False
    Private _userParentName As String = String.Empty
    Private _userRealName As String = String.Empty

    Public ReadOnly Property CloudModeOn As Boolean
        Get
            Return _cloudModeOn
        End Get
    End Property

    ''' <summary>
    ''' Empty unless the cloud login completed.
    ''' </summary>
    Public ReadOnly Property UserParentName As String
        Get
            If _cloudModeOn Then
                Return _userParentName
            End If

            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property UserRealName As String
        Get
            If _cloudModeOn Then
                Return _userRealName
            End If

            Return String.Empty
        End Get
    End Property
#Region "[Controls Events]"
    Private Sub clsFrmStart_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbxPass.KeyPress, tbxUser.KeyPress
        ' PerformClick does nothing while the button is disabled, so Enter is ignored until a user
        ' name is typed.
        If e.KeyChar = vbCr Then
            btnLogin.PerformClick()
            ' Marks the key as handled so the text box does not process the Enter itself.
            e.Handled = True
            Exit Sub
        ElseIf e.KeyChar = Chr(27) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Escape also cancels when focus is on one of the buttons.
    ''' </summary>
    Private Sub clsFrmStart_KeyPress2(sender As Object, e As KeyPressEventArgs) Handles btnLogin.KeyPress, btnCancel.KeyPress
        If e.KeyChar = Chr(27) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub frmStart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = fsGetAppNameAndVersion(True)
        lblWindowTitle.Text = fsGetAppNameAndVersion(True)
        Me.Icon = mdlOEM.IMG_APP_ICON
        pbxAppIcon.Image = mdlOEM.IMG_WINDOW_ICON
        pbxMELDAREL.Image = mdlOEM.IMG_COMPANY_LOGO
        pbxLogo.Image = mdlOEM.IMG_PRODUCT_LOGO
        pbxLogoPlus.Image = mdlOEM.IMG_PRODUCT2_LOGO
        pbxCloudLogo.Visible = mdlOEM.BOOL_SHOW_CLOUD_LOGO

        Me.tbxUser.Text = appStartLoginStateGetLastUser()
        Me.btnLogin.Text = My.Resources.StringResources.Login
        Me.btnCancel.Text = My.Resources.StringResources.Cancelar
        Me.lblWindowTitle.Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        Me.btnLogin.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        Me.btnCancel.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        Me.tbxPass.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        Me.tbxUser.Font = CustomFont.GetInstance(9, FontStyle.Regular)

        ' Set after the last user is filled in. MaxLength does not shorten text already in the
        ' box.
        tbxUser.MaxLength = MAX_LEN_USERNAME
        tbxPass.MaxLength = MAX_LEN_PASSWORD

        ' Called explicitly because assigning an unchanged Text, such as an empty last user,
        ' raises no TextChanged.
        pUpdateLoginButtonState()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Only the user name is required. An empty password still allows a login attempt.
    ''' </summary>
    Private Sub pUpdateLoginButtonState()
        btnLogin.Enabled = Not String.IsNullOrWhiteSpace(tbxUser.Text)
    End Sub

    Private Const MAX_LEN_USERNAME As Integer = 254
    Private Const MAX_LEN_PASSWORD As Integer = 4096

    Private Shared Function pPareceCorreoElectronico(s As String) As Boolean
        If String.IsNullOrWhiteSpace(s) Then Return False

        Dim idxAt As Integer = s.IndexOf("@"c)
        Return idxAt > 0 AndAlso idxAt < s.Length - 1
    End Function

    Private Sub pbxWindowIcon3_Click(sender As Object, e As EventArgs) Handles pbxWindowIcon3.Click, btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Set only in the cloud path. It can stay set even when the profile check later denies access.
    ''' </summary>
    Private _selectedUserAuth As UserAuth = Nothing

    Public ReadOnly Property SelectedUserAuth As UserAuth
        Get
            Return _selectedUserAuth
        End Get
    End Property

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        If String.IsNullOrWhiteSpace(tbxUser.Text) Then Return

        Dim usernameValid As Boolean = False
        Dim passwordValid As Boolean = False
        Dim tiedEmailOK As Boolean = False

        'check principal vs string
        Dim oIPrincipal_Input As New clsIPrincipal(tbxUser.Text, tbxPass.Text, False, clsUserProfile.appUserProfiles.Undefined)
        With oIPrincipal_Input


            ' A locally authenticated user closes the form at once, and the cloud path is never
            ' tried.
            If Not .Identity.IsAuthenticated Then
                If CType(.Identity, clsIIdentity).IsNameOk Then
                    usernameValid = True
                Else
                    usernameValid = False
                    ' The cloud path is tried only when the local name check failed and the name
                    ' has an "@" with text on both sides.
                    If pPareceCorreoElectronico(tbxUser.Text) Then
                        tiedEmailOK = True
                    End If
                End If

                If CType(.Identity, clsIIdentity).IsPassOk Then
                    passwordValid = True
                Else
                    passwordValid = False
                End If
            Else
                'si existe ya, no hay validacion de username o password a cloud

                ' Save as "last user". In next Login, we can retrieve it quickly
                My.User.CurrentPrincipal = oIPrincipal_Input
                appStartLoginStateSaveLastUser(tbxUser.Text)
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
                Exit Sub
            End If

        End With

        If tiedEmailOK Then
            'show loading screen

            Dim eCloudValidCredential As Boolean = False

            ' The cloud login and the saved last user use the trimmed name. The local check used
            ' the untrimmed text.
            Dim username As String = tbxUser.Text.Trim()
            ' Firebase authentication does not use profiles like EForm authentication does. 
            ' Use Undefined as login user parameter
            ' Then, in validation process, instead of validate user profile, get FireBase UserUid from User node
            Dim profile As clsUserProfile.appUserProfiles = clsUserProfile.appUserProfiles.Undefined

            ' disable form
            Me.Enabled = False

            ' show Working Wait Screen
            clsNEOcGUI.pShowWaitDialog(String.Format(My.Resources.StringResources.eCloudAutenticandoUsuario, username), CStr(mdlOEM.STR_APP_NAME))

            ' run authentication routine inside Task
            Dim taskLoginUser As Task(Of Boolean) = Task.Run(
                Async Function()
                    ' authenticate User with Firebase Auth
                    eCloudValidCredential = Await mdlMain.FirebaseLoginUserAsync(username, tbxPass.Text)
                    Return eCloudValidCredential
                End Function
            )

            ' wait for authentication to complete (wait for task to complete)
            Task.WaitAll(taskLoginUser)

            ' eCloudValidCredential is written inside the task and read only after Task.WaitAll
            ' has returned.
            If eCloudValidCredential Then

                ' Validation at cloud level is OK.
                ' Now, retrieve FireBase UserUid
                ' More than one UserUid for same eCloud userName can be found on UserAuth node
                ' Get UserUid linked to DefaultUserUid stored in firebase node Users/userId/defaultUserUid
                ' If not found in DefaultUserUid, there are more than one one UserUid related to same eCloud userName 
                ' In this case, call the User Selection Dialog, to let user to choose onde UserUId
                ' if not defaultUserUid related to username and only ONE UserUId for username exists, fine: use this one
                _selectedUserAuth = Nothing

                ' get userAuth objects for current userName. It returns a List with ALL userAuth entries linked to userName as field
                ' get default userUid if exists
                Dim listUserAuth As List(Of UserAuth) = mdlMain.FirebaseGetUserAuthEntriesByAuthUser()
                If listUserAuth IsNot Nothing Then
                    ' Keeps only entries whose userProfile matches one of the seven known roles,
                    ' ignoring case. Entries with any other role never reach the selection dialog.
                    listUserAuth.RemoveAll(
                    Function(x As UserAuth) As Boolean
                        Return (
                            x.userProfile.ToLowerInvariant() <> UserProfile.Installer.ToString().ToLowerInvariant() AndAlso
                            x.userProfile.ToLowerInvariant() <> UserProfile.Administrator.ToString().ToLowerInvariant() AndAlso
                            x.userProfile.ToLowerInvariant() <> UserProfile.Superadmin.ToString().ToLowerInvariant() AndAlso
                            x.userProfile.ToLowerInvariant() <> UserProfile.Manufacturer.ToString().ToLowerInvariant() AndAlso
                            x.userProfile.ToLowerInvariant() <> UserProfile.Maintainer.ToString().ToLowerInvariant() AndAlso
                            x.userProfile.ToLowerInvariant() <> UserProfile.Operator.ToString().ToLowerInvariant() AndAlso
                            x.userProfile.ToLowerInvariant() <> UserProfile.Reporter.ToString().ToLowerInvariant()
                        )
                    End Function
                    )
                End If

                ' Close working Wait  dialog
                clsNEOcGUI.pHideWaitDialog()

                ' if more than one UserId is related to username, ask user to choose the correct one
                If listUserAuth IsNot Nothing AndAlso listUserAuth.Count > 1 Then

                    ' Get Default UserUid from node Users/userId/defaultUserUId
                    Dim defaultUserUid As String = Nothing
                    ' A failed read of the default UserUid is swallowed. The selection dialog then
                    ' gets Nothing as the default.
                    Try
                        Dim taskGetDefaultUserUid As Task(Of String) = Task.Run(
                            Async Function()
                                Return Await FirebaseGetDefaultUserUidAsync()
                            End Function
                        )
                        ' wait for authentication to complete (wait for task to complete)
                        Task.WaitAll(taskGetDefaultUserUid)
                        defaultUserUid = taskGetDefaultUserUid.Result

                    Catch ex As Exception
                    End Try

                    ' USER SELECTION
                    Using frmUserAuth As New frmUserAccountSelect
                        frmUserAuth.SetAccounts(listUserAuth, defaultUserUid, username)
                        ' Re-enables this form while the modal selection dialog, owned by it, is
                        ' shown.
                        me.Enabled = True

                        If frmUserAuth.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso frmUserAuth.SelectedAccount IsNot Nothing Then
                            ' se asigna userAuth seleccionado
                            _selectedUserAuth = frmUserAuth.SelectedAccount
                            'se ha seleccionado un userAuth de los disponibles
                            ' check type of selecction. If Session, set in session only
                            'if Default assign default user for next time
                            Dim userUidStr As String = _selectedUserAuth.userUid

                            If Not String.IsNullOrEmpty(userUidStr) Then
                                ' set default user
                                Try
                                    ' The stored default is updated only when the data layer
                                    ' already has a current UserUid. Errors here are swallowed and
                                    ' do not stop the login.
                                    Dim userUidOldStr As String = If(dbEvacCloud?.UserUid, String.Empty)
                                    If Not String.IsNullOrEmpty(userUidOldStr) Then
                                        Dim taskSetDefaultUser As Task(Of Boolean) = Task.Run(
                                                Async Function()
                                                    Return Await FirebaseUpdateDefaultUserUidAsync(userUidOldStr, _selectedUserAuth.userUid)
                                                End Function
                                        )
                                        Task.WaitAll(taskSetDefaultUser)
                                    End If

                                Catch ex As Exception
                                End Try

                            End If

                            ' update DAL User uid
                            If dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(_selectedUserAuth.userUid) Then
                                dbEvacCloud.SelectedUserUid = _selectedUserAuth.userUid
                                ' remember last ecloud Firebase user UID
                                Call pRememberLastECloudFirebaseUserUid(_selectedUserAuth.userUid)
                            End If

                        Else
                            'se canceladoa seleccion de usuario
                            ' execute logout
                            FirebaseLogout()
                            ' Cancelling the selection logs out of Firebase, clears only the
                            ' password and returns before the icons are updated.
                            _selectedUserAuth = Nothing
                            Me.tbxPass.Text = String.Empty
                            Me.Enabled = True
                            Me.BringToFront()
                            Exit Sub
                        End If

                    End Using

                    ' poner enabled = false
                    Me.Enabled = False
                ElseIf listUserAuth IsNot Nothing AndAlso listUserAuth.Count = 1 Then
                    ' only one UserUId is configures for UserName
                    _selectedUserAuth = listUserAuth.Item(0)   ' first element of the list

                    ' With exactly one entry, no dialog is shown and the stored default is not
                    ' changed.
                    If dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(_selectedUserAuth.userUid) Then
                        ' already accessed to Firebase database
                        ' set userudid in DAL
                        dbEvacCloud.SelectedUserUid = _selectedUserAuth.userUid

                        ' remember userAuth as last Userudi
                        Call pRememberLastECloudFirebaseUserUid(_selectedUserAuth.userUid)

                    End If
                Else
                    ' no user auth exists
                    ' redirect to default profile user info loading
                End If


                ' Get profile and full User information from selected UserUid
                Dim codEmpresa As String = String.Empty

                Dim userProfileECloud As UserProfile = UserProfile.Undefined
                Dim userLogedECloud As User = Nothing
                Dim appUserProfile As clsUserProfile.appUserProfiles

                ' When the list was Nothing or empty after filtering, no UserAuth was chosen. The
                ' profile is then read from the logged-in Firebase user.
                If _selectedUserAuth IsNot Nothing Then
                    ' get profile id fronm UserAuth
                    Try
                        ' Parsing ignores case. An unknown profile text becomes Undefined, which
                        ' denies access below.
                        userProfileECloud = DirectCast([Enum].Parse(GetType(UserProfile), _selectedUserAuth.userProfile, True), UserProfile)
                    Catch ex As Exception
                        userProfileECloud = UserProfile.Undefined
                    End Try

                Else
                    'get profile id from current Firebase UserUid
                    ' show Working Wait Screen
                    clsNEOcGUI.pShowWaitDialog(String.Format(My.Resources.StringResources.eCloudAutenticandoUsuario, username), CStr(mdlOEM.STR_APP_NAME))

                    ' run authentication routine inside Task
                    Dim taskGetProfile As Task(Of UserProfile) = Task.Run(
                        Async Function()
                            ' get selected UserUid from Firebase database
                            userProfileECloud = Await FirebaseGetLoggedUserProfileAsync()
                            Return userProfileECloud
                        End Function
                    )
                    ' wait for authentication to complete (wait for task to complete)
                    Task.WaitAll(taskGetProfile)
                    ' Close working Wait dialog
                    clsNEOcGUI.pHideWaitDialog()

                End If

                Dim taskGetUser As Task(Of User) = Task.Run(
                    Async Function()
                        ' get selected UserUid from Firebase database
                        userLogedECloud = Await dbEvacCloud.GetUser()
                        Return userLogedECloud
                    End Function
                )
                ' wait for authentication to complete (wait for task to complete)
                Task.WaitAll(taskGetUser)


                If userLogedECloud IsNot Nothing Then
                    ' get user profile of validated eCloud user
                    Select Case userProfileECloud
                        Case UserProfile.Manufacturer
                            appUserProfile = clsUserProfile.appUserProfiles.ManufacturerProfile
                        Case UserProfile.Superadmin
                            appUserProfile = clsUserProfile.appUserProfiles.SuperadminProfile
                        Case UserProfile.Administrator
                            appUserProfile = clsUserProfile.appUserProfiles.AdministratorProfile
                        Case UserProfile.Installer
                            appUserProfile = clsUserProfile.appUserProfiles.InstallerProfile
                        Case UserProfile.Maintainer
                            appUserProfile = clsUserProfile.appUserProfiles.MaintainerProfile
                        Case UserProfile.Operator
                            appUserProfile = clsUserProfile.appUserProfiles.OperatorProfile
                        Case UserProfile.Reporter
                            appUserProfile = clsUserProfile.appUserProfiles.ReporterProfile
                        ' Any profile without a local mapping, including Undefined, clears the
                        ' credential flag so no principal is built.
                        Case Else
                            appUserProfile = clsUserProfile.appUserProfiles.Undefined
                            eCloudValidCredential = False
                    End Select

                    If eCloudValidCredential Then

                        ' The principal is marked authenticated with the mapped profile. Only this
                        ' path sets cloud mode.
                        Dim oIPrincipal As New clsIPrincipal(username, tbxPass.Text, True, appUserProfile)

                        ' Usuario valido. Crea Objeto Global
                        ' escribe el identity login

                        My.User.CurrentPrincipal = oIPrincipal
                        _cloudModeOn = True
                        ' These values are exposed only while cloud mode is on.
                        _userParentName = userLogedECloud.parentName
                        _userRealName = userLogedECloud.name


                        ' Save as "last user". In next Login, we can retrieve it quickly
                        appStartLoginStateSaveLastUser(username)

                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()

                    Else
                        ' invalid profile id stored in firebase
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.eCloudConexionAccesoDenegado, CStr(mdlOEM.STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                    End If


                Else
                    ' no user found
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.eCloudErrorAutenticacionECloud, CStr(mdlOEM.STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)

                    ' The user icon shows as wrong. passwordValid keeps the result of the local
                    ' check.
                    usernameValid = False

                End If
            Else
                ' no valid eCloud Authentication for username in eCloud
                clsNEOcGUI.pHideWaitDialog()

                clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.eCloudErrorAutenticacionECloud, CStr(mdlOEM.STR_APP_NAME), clsFrmDialog.Image.Warning, "", False)
                usernameValid = False
                passwordValid = False
            End If
        End If

        Me.Enabled = True
        Me.BringToFront()

        ' The icons show the local check. In the cloud path usernameValid is already False, so a
        ' failed cloud attempt always marks the user name as wrong.
        If usernameValid Then
            pbxUser.Image = My.Resources.UserBigIcon
        Else
            pbxUser.Image = My.Resources.WrongUserBigIcon
        End If
        If passwordValid Then
            pbxPass.Image = My.Resources.PasswordBigIcon
        Else
            pbxPass.Image = My.Resources.WrongPasswordBigIcon
        End If

    End Sub

    Private Sub pnlTopBar_MouseDown(sender As Object, e As MouseEventArgs) Handles pnltopBarMiddle.MouseDown, pnlTopBarRight.MouseDown, pbxAppIcon.MouseDown, lblWindowTitle.MouseDown
        _dragging = True
        ' Stores the cursor offset from the form origin in screen coordinates. With the cursor at
        ' 300,200 and the form at 250,180 the offset is 50,20. Moving the cursor to 400,260 then
        ' places the form at 350,240.
        _mousex = Cursor.Position.X - Me.Left
        _mousey = Cursor.Position.Y - Me.Top
    End Sub

    Private Sub pnlTopBar_MouseMove(sender As Object, e As MouseEventArgs) Handles pnltopBarMiddle.MouseMove, pnlTopBarRight.MouseMove, pbxAppIcon.MouseMove, lblWindowTitle.MouseMove
        If _dragging Then
            Me.Top = Cursor.Position.Y - _mousey
            Me.Left = Cursor.Position.X - _mousex
            pnlTopBar.Refresh()
        End If
    End Sub

    Private Sub pnlTopBar_MouseUp(sender As Object, e As MouseEventArgs) Handles pnltopBarMiddle.MouseUp, pnlTopBarRight.MouseUp, pbxAppIcon.MouseUp, lblWindowTitle.MouseUp
        _dragging = False
    End Sub

    ''' <summary>
    ''' Any edit resets both icons to their normal state until the next login attempt.
    ''' </summary>
    Private Sub tbxUser_TextChanged(sender As Object, e As EventArgs) Handles tbxUser.TextChanged, tbxPass.TextChanged
        pUpdateLoginButtonState()
        pbxUser.Image = My.Resources.UserBigIcon
        pbxPass.Image = My.Resources.PasswordBigIcon

    End Sub
#End Region

End Class

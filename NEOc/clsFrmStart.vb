' Runs the start-up login dialog. A local check comes first, and the cloud login runs only when
' the typed name is unknown locally and looks like an email address. The cloud path signs in,
' keeps the user's account entries that have a known profile, and picks one of them, either
' directly or through a chooser dialog. It then confirms the session stamp, loads the profile and
' user record, sets My.User.CurrentPrincipal and closes with OK. Any cloud step that fails logs
' out, clears the password and leaves the form open. The caller reads CloudModeOn, the two name
' properties and SelectedUserAuth after the dialog closes.
Imports FireBaseClient

Public Class clsFrmStart
    ''' <summary>
    ''' Along with _mousex and _mousey, this holds the drag state for the borderless top bar: the
    ''' cursor's offset from the form's corner, captured on mouse down.
    ''' </summary>
    Private _dragging As Boolean
    Private _mousex As Integer
    Private _mousey As Integer

    ''' <summary>
    ''' Set to True only after a full cloud login succeeds, and the same step fills the two name
    ''' fields, so the name properties return empty after a local-only login.
    ''' </summary>
    Private _cloudModeOn As Boolean = False
    Private _userParentName As String = String.Empty
    Private _userRealName As String = String.Empty

    ' Valores estándar de Windows para campos de credenciales.
    ' Se aplican tanto a Username como a Password.
    Private Const MAX_LEN_USERNAME = 254
    Private Const MAX_LEN_PASSWORD = 4096

    ''' <summary>
    ''' Reset to Nothing at the start of each cloud attempt and on every cloud failure path. It is
    ''' set from the chooser or from the single remaining entry, and it stays Nothing after a local
    ''' login.
    ''' </summary>
    Private _selectedUserAuth As UserAuth

    ''' <summary>
    ''' Indica si el sistema logró comunicarse con eCloud o no. Debe usarse
    ''' este flag para desactivar las funciones de nube que dependan de la
    ''' comunicación con eCloud.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CloudModeOn() As Boolean
        Get
            Return _cloudModeOn
        End Get
    End Property


    ''' <summary>
    ''' Nombre de la empresa que solicita la cuenta de usuario en este 
    ''' simulador. Si no se logró la validación de usuario en eCloud, el 
    ''' texto queda vacío.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UserParentName() As String
        Get
            If _cloudModeOn Then Return _userParentName Else Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Nombre personal del usuario. En un simulador, es el nombre de la 
    ''' persona. Si no se logró la validación de usuario en eCloud, el texto
    ''' queda vacío.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UserRealName() As String
        Get
            If _cloudModeOn Then Return _userRealName Else Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Selected User Authentication Stamp (UserUid). When several user account 
    ''' are valid for a UserUid based Auth User Credentials, this is the 
    ''' selected one.
    ''' This value is intended to be supplied to the calling form in order to
    ''' setup specific desktop features.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedUserAuth() As UserAuth
        Get
            Return _selectedUserAuth
        End Get
    End Property

    ''' <summary>
    ''' Enter in either text box goes through btnLogin, so it follows the same rules as a click.
    ''' Handled stops the key from reaching the text box, and Escape closes the dialog as cancelled.
    ''' </summary>
    Private Sub clsFrmStart_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbxPass.KeyPress, tbxUser.KeyPress
        If e.KeyChar = Chr(Keys.Enter) Then
            'apply password 
            btnLogin.PerformClick()
            e.Handled = True
        ElseIf e.KeyChar = Chr(Keys.Escape) Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Escape is also handled on the buttons because focus can rest on them, where the text-box
    ''' handler does not fire.
    ''' </summary>
    Private Sub clsFrmStart_KeyPress2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles btnLogin.KeyPress, btnCancel.KeyPress
        If e.KeyChar = Chr(Keys.Escape) Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Sets branding, captions and fonts, restores the last successful user name and applies the
    ''' length limits. The explicit button-state update covers the case where setting Text raises no
    ''' TextChanged, such as a restored name that is empty.
    ''' </summary>
    Private Sub frmStart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = fsGetAppNameAndVersion(True)
        Me.lblWindowTitle.Text = fsGetAppNameAndVersion(True)
        Me.Icon = mdlOEM.IMG_APP_ICON
        Me.pbxAppIcon.Image = mdlOEM.IMG_WINDOW_ICON
        Me.pbxMELDAREL.Image = mdlOEM.IMG_COMPANY_LOGO
        Me.pbxLogo.Image = mdlOEM.IMG_PRODUCT_LOGO
        Me.pbxLogoPlus.Image = mdlOEM.IMG_PRODUCT2_LOGO
        Me.pbxCloudLogo.Visible = mdlOEM.BOOL_SHOW_CLOUD_LOGO

        'Cargar último usuario (si hay)
        Me.tbxUser.Text = appStartLoginStateGetLastUser()
        'Actualiza el texto de los botones
        Me.btnLogin.Text = My.Resources.StringResources.Login
        Me.btnCancel.Text = My.Resources.StringResources.Cancelar

        Me.lblWindowTitle.Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        Me.btnLogin.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        Me.btnCancel.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        Me.tbxPass.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        Me.tbxUser.Font = CustomFont.GetInstance(9, FontStyle.Regular)

        Me.tbxUser.MaxLength = MAX_LEN_USERNAME
        Me.tbxPass.MaxLength = MAX_LEN_PASSWORD
        pUpdateLoginButtonState()
        Me.BringToFront()
    End Sub

    Private Sub pUpdateLoginButtonState()
        ' Only the user name is required, so an empty password still enables login.
        Me.btnLogin.Enabled = Not String.IsNullOrWhiteSpace(Me.tbxUser.Text)
    End Sub

    Private Shared Function pPareceCorreoElectronico(ByVal s As String) As Boolean
        If String.IsNullOrWhiteSpace(s) Then Return False

        Dim at = s.IndexOf("@"c)
        Return at > 0 AndAlso at < s.Length - 1
    End Function

    'Cerrar fomrulario 
    Private Sub pbxWindowIcon3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxWindowIcon3.Click, btnCancel.Click
        ' Shared by the title-bar close icon and the cancel button; both end the dialog as Cancel.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        ' Repeats the button-enable rule because Enter reaches this handler through PerformClick.
        If Not String.IsNullOrWhiteSpace(tbxUser.Text) Then

            ' mustShowEmail decides whether the cloud login runs, and isName and isPass pick the
            ' icons shown at the end.
            Dim mustShowEmail = False
            Dim isName = False
            Dim isPass = False

            ' Local check with False and Undefined as the last two arguments; the cloud path later
            ' builds its principal with True and the mapped profile.
            Dim identity As New clsIPrincipal(tbxUser.Text, tbxPass.Text, False, clsUserProfile.appUserProfiles.Undefined)
            If (identity.Identity.IsAuthenticated = False) Then 'informacion coniciden
                ' On a failed local login, IsNameOk and IsPassOk drive the icons. Only an unknown
                ' name that looks like an email goes on to the cloud attempt.
                If (CType(identity.Identity, clsIIdentity).IsNameOk) Then  'el usurio existe 
                    isName = True
                Else                                                      'el usurio no existe 
                    isName = False
                    If (pPareceCorreoElectronico(tbxUser.Text)) Then
                        mustShowEmail = True
                    End If
                End If

                If (CType(identity.Identity, clsIIdentity).IsPassOk) Then  'el password existe 
                    isPass = True
                Else                                                      'el password no existe 
                    isPass = False
                End If
            Else                                                'es un usuario correcto 

                ' Close does not leave this method, and with mustShowEmail still False, execution
                ' skips the cloud block and runs the final re-enable and icon code.
                My.User.CurrentPrincipal = identity

                'Guardar último usuario correcto.
                appStartLoginStateSaveLastUser(tbxUser.Text)

                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

            If mustShowEmail Then

                ' The email is trimmed both for the cloud and for saving as the last user, while
                ' the password is passed as typed.
                Dim email = tbxUser.Text.Trim()
                Dim cloudUserAuthenticated As Boolean
                Dim userUserProfile As clsUserProfile.appUserProfiles = clsUserProfile.appUserProfiles.Undefined

                ' The form is disabled and a wait dialog shown, because each Task.Run below is
                ' followed by Task.WaitAll and blocks this thread until it ends.
                ' cloudUserAuthenticated is written inside the lambda and read only after the
                ' wait.
                Me.Enabled = False
                clsNEOcGUI.pShowWaitDialog(String.Format(My.Resources.StringResources.eCloudAutenticandoUsuario, email), STR_APP_NAME)
                Dim t As Task(Of Boolean) =
                        Task.Run(Async Function()
                                     cloudUserAuthenticated = Await FirebaseLoginUserAsync(email, tbxPass.Text)
                                     Return cloudUserAuthenticated
                                 End Function)
                Task.WaitAll(t)

                If cloudUserAuthenticated Then
                    ' Clears any account left over from an earlier attempt before choosing a new
                    ' one.
                    _selectedUserAuth = Nothing

                    Dim userAuthEntries = mdlMain.FirebaseGetUserAuthEntriesByAuthUser()
                    If userAuthEntries IsNot Nothing Then

                        ' Quitar los usuarios que no están autorizados en este sistema
                        userAuthEntries.RemoveAll(
                            Function(a As UserAuth) As Boolean
                                Return (a.userProfile.ToLowerInvariant() <> UserProfile.Installer.ToString().ToLowerInvariant() AndAlso
                                        a.userProfile.ToLowerInvariant() <> UserProfile.Administrator.ToString().ToLowerInvariant() AndAlso
                                        a.userProfile.ToLowerInvariant() <> UserProfile.Superadmin.ToString().ToLowerInvariant() AndAlso
                                        a.userProfile.ToLowerInvariant() <> UserProfile.Manufacturer.ToString().ToLowerInvariant() AndAlso
                                        a.userProfile.ToLowerInvariant() <> UserProfile.Maintainer.ToString().ToLowerInvariant() AndAlso
                                        a.userProfile.ToLowerInvariant() <> UserProfile.Operator.ToString().ToLowerInvariant() AndAlso
                                        a.userProfile.ToLowerInvariant() <> UserProfile.Reporter.ToString().ToLowerInvariant())
                            End Function)

                    End If

                    ' Is Valid User 
                    clsNEOcGUI.pHideWaitDialog()

                    ' Holds the session stamp returned by account selection. It stays Nothing when
                    ' the list is Nothing or empty, and the current session is then captured
                    ' further down.
                    Dim ecs As ECloudSessionStamp = Nothing

                    ' Three cases: several entries open a chooser, one entry is taken directly,
                    ' and none goes straight to the session check with no selected account.
                    If userAuthEntries IsNot Nothing AndAlso userAuthEntries.Count > 1 Then

                        Dim selectedAccountUid As String = Nothing

                        Try
                            ' A failure to read the default account is ignored, and the chooser
                            ' then receives Nothing as the preselected uid.
                            Dim t0 As Task(Of String) = Task.Run(Async Function() Await FirebaseGetDefaultUserUidAsync())
                            Task.WaitAll(t0)
                            selectedAccountUid = t0.Result
                        Catch ex As Exception
                        End Try

                        Using userSelectForm As New frmUserAccountSelect()
                            userSelectForm.SetAccounts(userAuthEntries, selectedAccountUid, email)

                            ' Re-enabled while the modal chooser is shown, and disabled again once
                            ' it closes for the remaining cloud calls.
                            Me.Enabled = True

                            If userSelectForm.ShowDialog(Me) = DialogResult.OK AndAlso userSelectForm.SelectedAccount IsNot Nothing Then

                                _selectedUserAuth = userSelectForm.SelectedAccount

                                ' Selección exitosa:
                                ' recordar la selección hecha para la próxima 
                                ' Tipo de Usuario: el mismo que se haya seleccionado.
                                ' UserUid: el mismo Uid seleccionado 
                                ' Attempt : CloudUserAuth

                                If Not String.IsNullOrEmpty(_selectedUserAuth.userUid) Then
                                    Try
                                        ' The stored default is replaced only when dbEvacCloud
                                        ' already has a uid. Errors are swallowed so that account
                                        ' selection still goes ahead.
                                        Dim defaultUserUid As String = If(dbEvacCloud?.UserUid, String.Empty) ' Reemplazar si existe

                                        If Not String.IsNullOrEmpty(defaultUserUid) Then
                                            Dim t2 As Task(Of Boolean) =
                                             Task.Run(Async Function() Await FirebaseUpdateDefaultUserUidAsync(defaultUserUid, _selectedUserAuth.userUid))
                                            Task.WaitAll(t2)
                                        End If

                                    Catch ex As Exception

                                    End Try
                                End If

                                If dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(_selectedUserAuth.userUid) Then

                                    ' A Nothing stamp means the account could not be selected: the
                                    ' code logs out, resets the form and lets the user retry. On
                                    ' success, the uid is remembered.
                                    Dim t1 As Task(Of ECloudSessionStamp) = Task.Run(Async Function() Await FirebaseSelectUserAccountAsync(_selectedUserAuth.userUid))
                                    Task.WaitAll(t1)
                                    If t1.Result Is Nothing Then
                                        FirebaseLogout()
                                        Me._selectedUserAuth = Nothing
                                        Me.tbxPass.Text = String.Empty
                                        Me.Enabled = True
                                        Me.BringToFront()
                                        Return
                                    Else
                                        ecs = t1.Result
                                        pRememberLastECloudFirebaseUserUid(_selectedUserAuth.userUid)
                                    End If

                                Else
                                    ' Sin dbEvacCloud o sin userUid, esto no
                                    ' debería pasar.
                                End If

                            Else
                                ' Just in case: Dispose temp user 
                                FirebaseLogout()
                                Me._selectedUserAuth = Nothing
                                Me.tbxPass.Text = String.Empty
                                Me.Enabled = True
                                Me.BringToFront()
                                Return
                            End If
                        End Using

                        Me.Enabled = False

                    ElseIf userAuthEntries IsNot Nothing AndAlso userAuthEntries.Count = 1 Then
                        ' Con un solo user auth para el usuario, se acepta 
                        ' directamente y se recupera el UserUid.
                        _selectedUserAuth = userAuthEntries(0)

                        If dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(_selectedUserAuth.userUid) Then
                            Dim t1 As Task(Of ECloudSessionStamp) = Task.Run(Async Function() Await FirebaseSelectUserAccountAsync(_selectedUserAuth.userUid))
                            Task.WaitAll(t1)
                            If t1.Result Is Nothing Then
                                FirebaseLogout()
                                Me._selectedUserAuth = Nothing
                                Me.tbxPass.Text = String.Empty
                                Me.Enabled = True
                                Me.BringToFront()
                                Return
                            Else
                                ecs = t1.Result
                                pRememberLastECloudFirebaseUserUid(_selectedUserAuth.userUid)
                            End If
                        Else
                            ' Sin dbEvacCloud o sin userUid, esto no
                            ' debería pasar.
                        End If

                    End If

                    Dim information As String = String.Empty
                    Dim selectedUserProfile As UserProfile = UserProfile.Undefined
                    Dim fbUser As User = Nothing

                    Dim ecs2 As ECloudSessionStamp = ecs

                    ' With no stamp from account selection (empty or Nothing list), the stamp is
                    ' captured from the current dbEvacCloud session.
                    If ecs2 Is Nothing Then ecs2 = ECloudSessionCoordinator.Capture(dbEvacCloud)

                    ' Each abort below follows the same steps: log out, clear the selection and
                    ' password, re-enable the form and return, so no partial cloud state survives.
                    If ecs2 Is Nothing OrElse Not ECloudSessionCoordinator.IsCurrent(ecs2) Then
                        FirebaseLogout()
                        _selectedUserAuth = Nothing
                        tbxPass.Text = String.Empty
                        Enabled = True
                        BringToFront()
                        Return
                    End If

                    If _selectedUserAuth IsNot Nothing Then
                        ' Ordinal, case-sensitive match, so the session must point at exactly the
                        ' account that was chosen.
                        If Not String.Equals(ecs2.SelectedUserUid, _selectedUserAuth.userUid, StringComparison.Ordinal) Then
                            FirebaseLogout()
                            _selectedUserAuth = Nothing
                            tbxPass.Text = String.Empty
                            Enabled = True
                            BringToFront()
                            Return
                        End If

                        Try
                            ' Case-insensitive parse of the entry's profile string, so
                            ' "maintainer" gives Maintainer. An unparsable value becomes
                            ' Undefined, which later denies access.
                            selectedUserProfile = DirectCast([Enum].Parse(GetType(UserProfile), _selectedUserAuth.userProfile, True), UserProfile)
                        Catch ex4 As Exception
                            selectedUserProfile = UserProfile.Undefined
                        End Try

                    Else
                        ' Retriving information on selected User Account (Name, ParentName)

                        clsNEOcGUI.pShowWaitDialog(String.Format(My.Resources.StringResources.eCloudAutenticandoUsuario, email), STR_APP_NAME)
                        'Cargar perfil de usuario.
                        Dim tup As Task(Of UserProfile) = Task.Run(Async Function()
                                                                       selectedUserProfile = Await ECloudSessionCoordinator.RunAsync(Of UserProfile)(ecs2, Function(db) db.GetUserProfile(), Nothing)
                                                                       Return selectedUserProfile
                                                                   End Function)
                        Task.WaitAll(tup)
                        clsNEOcGUI.pHideWaitDialog()
                    End If

                    ' The user record is fetched in both cases and supplies the parent and
                    ' personal names.
                    Dim t2u As Task(Of User) = Task.Run(Async Function()
                                                            fbUser = Await ECloudSessionCoordinator.RunAsync(Of User)(ecs2,
                                                                Function(db)
                                                                    Return db.GetUser()
                                                                End Function, Nothing)
                                                            Return fbUser
                                                        End Function)
                    Task.WaitAll(t2u)

                    ' Checked again after the awaited calls, so data fetched for a session that is
                    ' no longer current is not used.
                    If Not ECloudSessionCoordinator.IsCurrent(ecs2) Then
                        FirebaseLogout()
                        _selectedUserAuth = Nothing
                        tbxPass.Text = String.Empty
                        Enabled = True
                        BringToFront()
                        Return
                    End If

                    If fbUser IsNot Nothing Then
                        ' Maps the cloud profile to the local enum. Undefined turns
                        ' cloudUserAuthenticated off, so the user gets the access-denied dialog
                        ' instead of logging in.
                        Select Case selectedUserProfile

                            Case UserProfile.Manufacturer
                                userUserProfile = clsUserProfile.appUserProfiles.ManufacturerProfile
                            Case UserProfile.Superadmin
                                userUserProfile = clsUserProfile.appUserProfiles.SuperadminProfile
                            Case UserProfile.Administrator
                                userUserProfile = clsUserProfile.appUserProfiles.AdministratorProfile
                            Case UserProfile.Installer
                                userUserProfile = clsUserProfile.appUserProfiles.InstallerProfile
                            Case UserProfile.Maintainer
                                userUserProfile = clsUserProfile.appUserProfiles.MaintainerProfile
                            Case UserProfile.Operator
                                userUserProfile = clsUserProfile.appUserProfiles.OperatorProfile
                            Case UserProfile.Reporter
                                userUserProfile = clsUserProfile.appUserProfiles.ReporterProfile
                            Case Else
                                userUserProfile = clsUserProfile.appUserProfiles.Undefined

                                ' No CloudUserAuth when this user has no profile.
                                cloudUserAuthenticated = False
                        End Select

                        If cloudUserAuthenticated Then
                            ' Unlike the local check, the principal uses the trimmed email, True
                            ' and the mapped profile. Cloud mode and the names become visible to
                            ' the caller only here.
                            Dim principal = New clsIPrincipal(email, tbxPass.Text, True, userUserProfile)
                            My.User.CurrentPrincipal = principal
                            _cloudModeOn = True

                            _userParentName = fbUser.parentName
                            _userRealName = fbUser.name

                            'Guardar último usuario correcto.
                            appStartLoginStateSaveLastUser(email)

                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                            Me.Close()
                        Else
                            ' Authenticated but without a usable profile: the warning is shown and
                            ' the form stays open.
                            clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.eCloudConexionAccesoDenegado, STR_APP_NAME,
                                                      clsFrmDialog.Image.Warning, "", False)
                        End If
                    Else
                        ' No user record came back; isName set to False marks the user icon as
                        ' wrong.
                        clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.eCloudErrorAutenticacionECloud, STR_APP_NAME,
                                                  clsFrmDialog.Image.Warning, "", False)
                        isName = False
                    End If

                Else
                    ' Cloud sign-in failed, so both icons are marked as wrong.
                    clsNEOcGUI.pHideWaitDialog()
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.eCloudErrorAutenticacionECloud, STR_APP_NAME,
                                                  clsFrmDialog.Image.Warning, "", False)
                    isName = False
                    isPass = False
                End If

            End If

            ' Reached after a failed attempt and also after the closing success paths, since none
            ' of them return. It restores the form and sets the icons from isName and isPass.
            Me.Enabled = True
            Me.BringToFront()

            'Si el usuario o el password no son correctos marca la información errada.
            If isName Then
                pbxUser.Image = My.Resources.UserBigIcon
            Else
                pbxUser.Image = My.Resources.WrongUserBigIcon
            End If
            If isPass Then
                pbxPass.Image = My.Resources.PasswordBigIcon
            Else
                pbxPass.Image = My.Resources.WrongPasswordBigIcon
            End If
        End If
    End Sub

    Private Sub pnlTopBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnltopBarMiddle.MouseDown, lblWindowTitle.MouseDown, _
        pnlTopBarRight.MouseDown, pbxAppIcon.MouseDown
        _dragging = True
        ' Stores the cursor's offset from the form's top-left corner, so the grabbed point stays
        ' under the cursor while dragging.
        _mousex = Cursor.Position.X - Me.Left
        _mousey = Cursor.Position.Y - Me.Top
    End Sub

    Private Sub pnlTopBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnltopBarMiddle.MouseMove, lblWindowTitle.MouseMove, _
        pnlTopBarRight.MouseMove, pbxAppIcon.MouseMove
        If _dragging Then
            ' Keeps the offset constant: with an offset of (30,10) and the cursor at (500,300),
            ' the form moves to left 470, top 290. Refresh repaints the top bar during the move.
            Me.Top = Cursor.Position.Y - _mousey
            Me.Left = Cursor.Position.X - _mousex
            Me.pnlTopBar.Refresh()
        End If
    End Sub

    Private Sub pnlTopBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnltopBarMiddle.MouseUp, lblWindowTitle.MouseUp, _
        pnlTopBarRight.MouseUp, pbxAppIcon.MouseUp
        ' Ends the drag, so later mouse moves no longer move the form.
        _dragging = False
    End Sub

    Private Sub tbxUser_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxUser.TextChanged, tbxPass.TextChanged
        ' Any edit re-checks the login button and resets both icons, clearing the wrong-credential
        ' marks from the last attempt.
        pUpdateLoginButtonState()
        Me.pbxUser.Image = My.Resources.UserBigIcon
        Me.pbxPass.Image = My.Resources.PasswordBigIcon
    End Sub
End Class

' Lists the cloud systems the logged-in user can reach, keeps their connected state current, and
' starts a cloud connection to the one the user picks. Load fetches the profile, the heartbeat
' threshold and the system list into a FilterList behind a BindingSource, then subscribes to
' Firebase change feeds for the list and for each system's lastConnectionDate. Every feed callback
' is marshalled to the UI thread with BeginInvoke and edits the list only while holding the
' single-permit semaphore sem. A 5-second pool-thread timer re-evaluates connected flags. Grid
' refreshes are coalesced through a short UI timer. Manufacturer profiles additionally get partner
' and account display names resolved from a cached partner dictionary.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports FireBaseClient
Imports NEOcDataModel
Imports Firebase.Database.Streaming
Imports MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient
Imports MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult


Public Class frmECloud

    ''' <summary>
    ''' Heartbeat settings received through pUpdateHeartBeatConfig. Their sum becomes
    ''' coreSystemConnectionCheckInterval.
    ''' </summary>
    Friend coreSystemConnectionHeartBeatOffset As UShort
    Friend coreSystemConnectionHeartBeatPeriod As UShort
    ''' <summary>
    ''' Threshold in whole minutes, compared against DateDiff(Minute) results. A system whose last
    ''' connection is at least this many minutes old counts as disconnected. For example, period 15
    ''' and offset 1 give 16: a gap of 10 minutes is connected and a gap of 16 is not.
    ''' </summary>
    Friend coreSystemConnectionCheckInterval As UShort

    ''' <summary>
    ''' Interval in milliseconds of tmrConn, the periodic pass that recomputes every system's
    ''' connected flag.
    ''' </summary>
    Private Const cCORE_CONNECTION_CHECKING_PERIOD As Integer = 5000

    ''' <summary>
    ''' Shared flag set while the grid's vertical scrollbar holds mouse capture.
    ''' pResetDgvBindingSource reads it to skip restoring the scroll position during a drag.
    ''' </summary>
    Private Shared MouseIsDown As Boolean = False

    Private _corePort As UShort = 0
    Private _coreAddress As String = String.Empty
    Private _cloud As Boolean
    Private _coreName As String = String.Empty
    Private _coreSerialNumber As String = String.Empty
    Private _coreServiceName As String = String.Empty
    Private _coreValSession As String = String.Empty
    Private _userProfile As String
    ''' <summary>
    ''' Single-permit lock around every read or write of _userSystemsB and _userSystems. Every
    ''' acquirer releases it in a Finally. Callers on the UI thread use WaitAsync so the message
    ''' loop keeps running while they wait.
    ''' </summary>
    Private sem As New SemaphoreSlim(1, 1)
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, not the UI thread. For this
    ''' reason hTmrConnected only touches list data under sem and reaches the grid through
    ''' BeginInvoke.
    ''' </summary>
    Private tmrConn As New System.Timers.Timer
    ''' <summary>
    ''' Set when the form starts closing; the connection timer is not started again after that.
    ''' Starts from the timer's pool thread and the dispose in FormClosing take tmrConnLock.
    ''' </summary>
    Private _closing As Boolean
    Private ReadOnly tmrConnLock As New Object

    ''' <summary>
    ''' Immutable pair of last connection time (UTC) and connected flag. pUpdateUserSystems looks
    ''' these up per system uid when seeding new rows.
    ''' </summary>
    Private Structure CoreConnectionInfo
        Public ReadOnly CoreLastConnUTC As Date
        Public ReadOnly Conn As Boolean

        Public Sub New(lastUtc As Date, isConnected As Boolean)
            CoreLastConnUTC = lastUtc
            Conn = isConnected
        End Sub
    End Structure

    ''' <summary>
    ''' Builds the form with every panel hidden and the loading panel created. Runtime data is
    ''' fetched later in frmECloud_Load.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Me.AutoSize = False
        ' Elements are typed Object, so .font is late-bound. This applies only to the direct
        ' children of the form, so nested controls keep their own fonts until they are set
        ' explicitly below.
        For Each ctrl As Object In Me.Controls
            ctrl.font = CustomFont.GetInstance(9, FontStyle.Regular)
        Next

        ' Routes grid binding errors to pDgvDataError, which suppresses the default exception
        ' dialog.
        AddHandler dgvAllSystems.DataError, AddressOf pDgvDataError

        ' Every panel starts hidden and disabled. pShowCloudSystemsPanelAsync makes the systems
        ' panel visible only after the data is bound.
        pnlCloudConnectionSystems.Visible = False
        pnlChooseConnection.Visible = False
        pnlChooseConnection.Enabled = False
        pnlCloudConnectionLogin.Visible = False
        pnlCloudConnectionLogin.Enabled = False

        Me.pCreateLoadingSystemsPanel()

        ' Both timers are created here rather than in Load so that the handlers bound to these
        ' WithEvents fields exist before any text change or refresh request can arrive.
        Me.tmrSearchDebounce = New System.Windows.Forms.Timer() With {.Interval = cSEARCH_DEBOUNCE_MS, .Enabled = False}
        Me.tmrDeferDgvRefresh = New System.Windows.Forms.Timer() With {.Interval = cDEFER_DGV_REFRESH_MS, .Enabled = False}

        lblECloudUserName.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserNameLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblECloudUserEmail.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserEmailLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblECloudUserAccount.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserAccountLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblEcloudUserProfile.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserProfileLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)

        Me.pApplyECloudLocalizedTexts()
    End Sub

    ''' <summary>
    ''' Leaving the scrollbar clears the drag flag in case a capture change was missed.
    ''' </summary>
    Private Sub Scrollbar_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        MouseIsDown = False
    End Sub

    ''' <summary>
    ''' Each capture change flips the flag, so capture gained sets it and capture lost clears it.
    ''' The two events must stay paired for the flag to stay correct.
    ''' </summary>
    Private Sub Scrollbar_MouseCaptureChanged(ByVal sender As Object, ByVal e As EventArgs)
        MouseIsDown = Not MouseIsDown
    End Sub

    ''' <summary>
    ''' GDI function that returns a handle to a rounded-rectangle region built from the given corner
    ''' coordinates and ellipse sizes.
    ''' </summary>
    Private Declare Function CreateRoundRectRgn Lib "Gdi32.dll" (
            ByVal nLeftRect As Integer,
            ByVal nTopRect As Integer,
            ByVal nRightRect As Integer,
            ByVal nBottomRect As Integer,
            ByVal nWidthEllipse As Integer,
            ByVal nHeightEllipse As Integer) As IntPtr

    ''' <summary>
    ''' Custom painting: header cells get a flat look with only a bottom rule, and read-only
    ''' checkbox cells show an icon instead of the standard checkbox.
    ''' </summary>
    Private Sub dgvAllSystems_CellPainting(sender As Object, e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvAllSystems.CellPainting
        If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then 'Header
            ' Paints everything but the border, so the single line drawn next is the only
            ' separator under the header.
            e.Paint(e.CellBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.Border)
            Using P As New Pen(Color.Black, 1)
                ' Bottom is exclusive, so Bottom - 1 is the last pixel row inside the cell.
                Dim YOffset As Integer = e.CellBounds.Bottom - 1
                e.Graphics.DrawLine(P, e.CellBounds.Left, YOffset, e.CellBounds.Right, YOffset)
            End Using
            e.Handled = True

        ElseIf sender(e.ColumnIndex, e.RowIndex).GetType Is GetType(DataGridViewCheckBoxCell) AndAlso sender(e.ColumnIndex, e.RowIndex).ReadOnly Then
            ' Background only. The checkbox glyph itself is never drawn for read-only check cells.
            e.PaintBackground(e.ClipBounds, True)
            If e.Value Then
                ' The icon is 12x12, so subtracting 6 from each center coordinate centers it. In a
                ' 100x24 cell at X=0,Y=0 it is drawn at (44,6).
                e.Graphics.DrawImage(My.Resources.ico_check, e.CellBounds.X + CInt(e.CellBounds.Width / 2) - 6, e.CellBounds.Y + CInt(e.CellBounds.Height / 2) - 6, 12, 12)
            End If

            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Binding layer between dgvAllSystems and _userSystemsB. ResetBindings on it is the single
    ''' point where the grid re-reads the list.
    ''' </summary>
    Private _bsUserSystems As BindingSource

    ''' <summary>
    ''' Raw system records from the last full fetch. They are replaced, never merged, under sem.
    ''' </summary>
    Private _userSystems As List(Of FireBaseClient.System)
    ''' <summary>
    ''' Displayed rows. allItems holds every system, while the enumerable view and Count reflect the
    ''' current search filter.
    ''' </summary>
    Private WithEvents _userSystemsB As FilterList(Of UserCoreSystem)

    ''' <summary>
    ''' Message label inside pnlLoadingSystems. It fills the panel and its text is set in Load.
    ''' </summary>
    Private lblLoadingSystemsMessage As Label

    Private pnlLoadingSystems As Panel

#Region "Form Localzation"
    ''' <summary>
    ''' Loads every caption and column header from string resources.
    ''' pUpdatePartnerColumnHeaderByProfile may later replace the partner and account headers
    ''' depending on the profile.
    ''' </summary>
    Private Sub pApplyECloudLocalizedTexts()
        Me.Text = My.Resources.StringResources.eCloudFormCaption

        lblCloudConnection1.Text = My.Resources.StringResources.eCloudBannerTitulo
        lblCloudConnection2.Text = My.Resources.StringResources.eCloudBannerTitulo
        lblConnectionMode.Text = My.Resources.StringResources.eCloudTituloModoConexionMayus
        lblECoreSystemsList.Text = My.Resources.StringResources.eCloudListaDispositivosEvacUsuario
        lblSystemsCount.Text = String.Empty
        lblCloudConnectionUser.Text = My.Resources.StringResources.eCloudUsuario
        lblCloudConnectionPass.Text = My.Resources.StringResources.eCloudPassword

        btnCloudLogin.Text = My.Resources.StringResources.eCloudAutenticar
        btnBackFromCloudConnectionLogin.Text = My.Resources.StringResources.eCloudAtras

        btnCloudConnect.Text = My.Resources.StringResources.eCloudConectarConSistemaECore
        btnBackFromCloudConnectionSystems.Text = My.Resources.StringResources.eCloudAtras

        btnCloudConnection.Text = My.Resources.StringResources.eCloudModoECloud
        btnLocalConnection.Text = My.Resources.StringResources.eCloudModoRedLocal

        lblECloudUserNameLabel.Text = My.Resources.StringResources.Usuario & ":"
        lblECloudUserEmailLabel.Text = My.Resources.StringResources.Email & ":"
        lblECloudUserAccountLabel.Text = My.Resources.StringResources.eCloudCuenta & ":"
        lblECloudUserProfileLabel.Text = My.Resources.StringResources.Perfil & ":"

        colUserSystemsUid.HeaderText = My.Resources.StringResources.Uid
        colUserSystemsPartner.HeaderText = My.Resources.StringResources.eCloudPartner
        colUserSystemsAccount.HeaderText = My.Resources.StringResources.eCloudCuenta
        colUserSystemsName.HeaderText = My.Resources.StringResources.Nombre
        colUserSystemsProject.HeaderText = My.Resources.StringResources.Proyecto
        colUserSystemsCountry.HeaderText = My.Resources.StringResources.eCloudColumnaPais
        colUserSystemsLocation.HeaderText = My.Resources.StringResources.Ubicación
        colUserSystemsSerialNumber.HeaderText = My.Resources.StringResources.NúmeroDeSerie
        colUserSystemsLastSeen.HeaderText = My.Resources.StringResources.eCloudColumnaUltimaConexion
        colUserSystemsConnected.HeaderText = My.Resources.StringResources.eCloudColumnaConectado
        colUserSystemsEnabled.HeaderText = My.Resources.StringResources.Habilitado
        colUserSystemsExpired.HeaderText = My.Resources.StringResources.eCloudColumnaExpirado
    End Sub
#End Region

    ''' <summary>
    ''' Startup sequence. The steps are ordered: the profile must be known before the columns are
    ''' configured, the heartbeat threshold before any connected state is computed, and the full
    ''' list loaded before live subscriptions start, so that change events find existing rows. The
    ''' Finally always hides the loading panel, even if a step throws.
    ''' </summary>
    Private Async Sub frmECloud_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.lblLoadingSystemsMessage.Text = My.Resources.StringResources.eCloudObteniendoListaSistemas
        Me.pPositionLoadingSystemsPanel()
        Me.pnlLoadingSystems.Visible = True
        Me.pnlLoadingSystems.BringToFront()
        Try
            lblECloudUserName.Font = CustomFont.GetInstance(9, FontStyle.Regular)
            lblEcloudUserProfile.Font = CustomFont.GetInstance(9, FontStyle.Regular)

            ' The profile enum is stored as text and compared case-insensitively against the
            ' manufacturer name throughout the form.
            Dim usr As FireBaseClient.UserProfile = Await mdlMain.FirebaseGetLoggedUserProfileAsync()
            Me._userProfile = usr.ToString
            Me.pUpdatePartnerColumnHeaderByProfile()

            ' The grid does not expose its vertical scrollbar publicly, so reflection fetches it
            ' to track mouse capture. If the property is not found, no handlers are attached and
            ' MouseIsDown stays False.
            Dim vertScrollBar As Reflection.PropertyInfo = dgvAllSystems.GetType.GetProperty("VerticalScrollBar", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If Not vertScrollBar Is Nothing Then
                With CType(vertScrollBar.GetValue(dgvAllSystems, Nothing), ScrollBar)
                    AddHandler .MouseCaptureChanged, AddressOf Me.Scrollbar_MouseCaptureChanged
                    AddHandler .MouseLeave, AddressOf Me.Scrollbar_MouseLeave
                End With
            End If

            ' Stopped before configuring so that no Elapsed fires before the list exists. It is
            ' started later by pShowCloudSystemsPanelAsync.
            tmrConn.Stop()

            tmrConn.Interval = cCORE_CONNECTION_CHECKING_PERIOD

            AddHandler tmrConn.Elapsed, AddressOf hTmrConnected

            lblSystemsCount.Text = String.Empty

            ' The list is created empty here, before any Firebase callback can run. Callbacks
            ' index _userSystemsB.allItems without a null check.
            _bsUserSystems = New BindingSource
            _userSystems = New List(Of FireBaseClient.System)
            _userSystemsB = New FilterList(Of UserCoreSystem)() With {.RaiseListChangedEvents = True}

            _bsUserSystems.DataSource = _userSystemsB

            ' Turns on the grid's non-public DoubleBuffered property through reflection to reduce
            ' flicker during frequent ResetBindings calls.
            dgvAllSystems.GetType.GetProperty("DoubleBuffered", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dgvAllSystems, True, Nothing)
            dgvAllSystems.DefaultCellStyle.Font = CustomFont.GetInstance(9, FontStyle.Regular)
            dgvAllSystems.ColumnHeadersDefaultCellStyle.Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
            dgvAllSystems.ColumnHeadersHeight = 35

            dgvAllSystems.AutoGenerateColumns = False
            dgvAllSystems.EnableHeadersVisualStyles = False
            dgvAllSystems.CellBorderStyle = DataGridViewCellBorderStyle.None
            dgvAllSystems.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
            dgvAllSystems.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            dgvAllSystems.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_BACK
            dgvAllSystems.AlternatingRowsDefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ALT_BACK

            ' Seeds the threshold from the current config. Later changes arrive through
            ' pUpdateHeartBeatConfig.
            Dim heartBeatConfig As FireBaseClient.HeartBeatConfig = Await mdlMain.FirebaseGetHeartBeatConfig()
            Me.coreSystemConnectionCheckInterval = heartBeatConfig.period + heartBeatConfig.offset

            mdlMain.FirebaseSubscribeToHeartBeatConfig(AddressOf pUpdateHeartBeatConfig)

            ' A full reload fills the list and subscribes to each system's state before enrichment
            ' and the live list subscription start.
            Await Me.pUpdateUserSystems()

            ' Only the manufacturer profile needs partner and account names, so only that profile
            ' pays for the partner fetch.
            If Me._userProfile IsNot Nothing AndAlso Me._userProfile.Equals(FireBaseClient.UserProfile.manufacturer.ToString, StringComparison.OrdinalIgnoreCase) Then
                Await Me.pEnrichUserCoreSystemsForManufacturerAsync()
            End If

            Me.pResetDgvBindingSource()
            ' Subscribed after the initial load, so incoming add or update events merge into
            ' existing rows by uid instead of duplicating them.
            Await mdlMain.FirebaseSubscribeToUserSystems(AddressOf pUpdateUserCoreSystem)
            Await Me.pShowCloudSystemsPanelAsync()
        Finally
            ' The loading panel may still be showing if an earlier step threw before
            ' pShowCloudSystemsPanelAsync ran.
            If Me.pnlLoadingSystems IsNot Nothing Then
                Me.pnlLoadingSystems.Visible = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the loading panel centered while it is visible during resizing.
    ''' </summary>
    Private Sub frmECloud_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Me.pnlLoadingSystems IsNot Nothing AndAlso Me.pnlLoadingSystems.Visible Then
            Me.pPositionLoadingSystemsPanel()
        End If
    End Sub

    ''' <summary>
    ''' Builds a bordered white message box that overlays the form while systems load. It is added
    ''' to the form's controls, so BringToFront can raise it above the other panels.
    ''' </summary>
    Private Sub pCreateLoadingSystemsPanel()
        Me.lblLoadingSystemsMessage = New Label() With {
            .AutoSize = False,
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .UseMnemonic = False,
            .Font = CustomFont.GetInstance(9, FontStyle.Regular),
            .ForeColor = Color.Black,
            .BackColor = Color.White
        }

        ' Fixed 440x80 size. pPositionLoadingSystemsPanel centers it using this size.
        Me.pnlLoadingSystems = New Panel() With {
            .Size = New Size(CInt(440), 80),
            .BackColor = Color.White,
            .BorderStyle = BorderStyle.FixedSingle,
            .Visible = False,
            .TabStop = False,
            .Padding = New Padding(16, 12, 16, 12)
        }
        Me.pnlLoadingSystems.Controls.Add(Me.lblLoadingSystemsMessage)

        Me.Controls.Add(Me.pnlLoadingSystems)
    End Sub

    Private Sub pPositionLoadingSystemsPanel()
        If Me.pnlLoadingSystems IsNot Nothing Then
            ' Centers the panel and clamps at 0 so it never goes off the left or top edge. With a
            ' client width of 400, (400 - 440) \ 2 = -20, so Left becomes 0.
            Me.pnlLoadingSystems.Left = Math.Max(0, (Me.ClientSize.Width - Me.pnlLoadingSystems.Width) \ 2)
            Me.pnlLoadingSystems.Top = Math.Max(0, (Me.ClientSize.Height - Me.pnlLoadingSystems.Height) \ 2)
        End If
    End Sub

    ''' <summary>
    ''' Fills the user labels. It returns without awaiting anything if a UserAuth entry for the
    ''' selected user has a partner name; otherwise it falls back to a user record fetched from the
    ''' database.
    ''' </summary>
    Private Async Function pBindUserProfileLabelsAsync() As Task
        If Me.IsDisposed Then Exit Function
        Me.lblECloudUserEmail.Text = My.User.Name

        Me.lblEcloudUserProfile.Text = clsNEOcGUI.currentProfile.fsGetProfileName()

        ' The name and account labels are left unchanged when there is no cloud session.
        If mdlMain.dbEvacCloud IsNot Nothing AndAlso mdlMain.dbEvacCloud.Logged Then
            Dim sel As FireBaseClient.UserAuth = Me.pGetSelectedUserAuth()
            If sel IsNot Nothing AndAlso Not String.IsNullOrEmpty(sel.partnerName) Then
                Me.lblECloudUserName.Text = sel.userName
                Me.lblECloudUserAccount.Text = sel.partnerName
                Exit Function
            End If

            ' Reached when no selected entry exists or its partnerName is empty. The account label
            ' then shows the user's parentName.
            Dim selUser As FireBaseClient.User = Await mdlMain.dbEvacCloud.GetUser()

            If selUser IsNot Nothing Then
                Me.lblECloudUserName.Text = selUser.name
                Me.lblECloudUserAccount.Text = selUser.parentName
            End If
        End If
    End Function

    ''' <summary>
    ''' Binds the grid to the BindingSource and sorts by name ascending. The glyph is set explicitly
    ''' so the header shows the active sort.
    ''' </summary>
    Private Sub pAttachDgvAndSortSystems()
        dgvAllSystems.SuspendLayout()
        dgvAllSystems.DataSource = _bsUserSystems
        dgvAllSystems.Sort(dgvAllSystems.Columns(colUserSystemsName.Index), ListSortDirection.Ascending)
        colUserSystemsName.HeaderCell.SortGlyphDirection = System.Windows.Forms.SortOrder.Ascending
        dgvAllSystems.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Hides the loading panel, binds labels and grid, starts the connection timer, and switches
    ''' the visible panel to the system list. Layout is suspended throughout so the panel switch
    ''' draws once.
    ''' </summary>
    Private Async Function pShowCloudSystemsPanelAsync() As Task
        Me.SuspendLayout()
        If Me.pnlLoadingSystems IsNot Nothing Then
            Me.pnlLoadingSystems.Visible = False
        End If

        ' Marks the form as being in cloud mode.
        _cloud = True

        Await Me.pBindUserProfileLabelsAsync()
        Me.pUpdatePartnerColumnHeaderByProfile()
        Me.pAttachDgvAndSortSystems()

        Me.pUpdateSystemsCount()

        ' The closing check keeps the timer from restarting after FormClosing has disposed it.
        If Not Me._closing Then tmrConn.Start()

        pnlChooseConnection.Visible = False
        pnlChooseConnection.Enabled = False
        pnlCloudConnectionLogin.Visible = False
        pnlCloudConnectionLogin.Enabled = False
        pnlCloudConnectionSystems.Visible = True
        pnlCloudConnectionSystems.Enabled = True
        pnlCloudConnectionSystems.BringToFront()
        Me.ResumeLayout()
    End Function

    ''' <summary>
    ''' Tears down the list before the account changes. It stops the timer, unbinds the grid, drops
    ''' all subscriptions, clears data and labels, and invalidates the partner cache. It exits if
    ''' Load never built the list or if the form is gone.
    ''' </summary>
    Friend Async Function pHideSystemsPanelForAccountSwitchAsync() As Task
        If Me._userSystemsB Is Nothing OrElse Me.IsDisposed Then
            Exit Function
        End If

        ' Stopped first, so a timer pass cannot re-evaluate rows that are about to be cleared.
        Me.tmrConn.Stop()
        Me.pnlCloudConnectionSystems.Visible = False
        Me.pnlCloudConnectionSystems.Enabled = False
        ' Unbinding before Clear keeps the grid from repainting rows as they vanish.
        Me.dgvAllSystems.DataSource = Nothing
        mdlMain.FirebaseUnsubscribeToUserSystems()
        Dim systemUids As New List(Of String)
        ' Uids are copied under the lock, but unsubscribing happens after the release, so Firebase
        ' calls are not made while sem is held.
        Await Me.sem.WaitAsync()
        Try
            For i As Integer = 0 To Me._userSystemsB.allItems.Count - 1
                systemUids.Add(Me._userSystemsB.allItems(i).uid)
            Next
            Me._userSystemsB.Clear()
            Me._userSystems = New List(Of FireBaseClient.System)
        Finally
            Me.sem.Release()
        End Try
        ' Drops each per-system state subscription that Load or pUpdateUserCoreSystem opened for
        ' the old account.
        For Each uid As String In systemUids
            mdlMain.FirebaseUnsubscribeToUserSystemState(uid)
        Next

        Me.lblECloudUserName.Text = String.Empty
        Me.lblEcloudUserProfile.Text = String.Empty
        Me.lblSystemsCount.Text = String.Empty
        ' Suppressing the debounce keeps clearing the search box from scheduling a filter pass on
        ' a list that is being emptied.
        Me._suppressSearchDebounce = True
        Try
            If Me.tmrSearchDebounce IsNot Nothing Then
                Me.tmrSearchDebounce.Stop()
            End If
            Me.tbxSearch.Text = String.Empty
        Finally
            Me._suppressSearchDebounce = False
        End Try
        ' Forces the next manufacturer lookup to refetch partners for the new account.
        Me._cachedPartnersByUid = Nothing
    End Function

    ''' <summary>
    ''' Returns the UserAuth entry whose userUid equals the selected user uid. It returns Nothing
    ''' when not logged in, when no user is selected, or when there are no entries.
    ''' </summary>
    Private Function pGetSelectedUserAuth() As FireBaseClient.UserAuth
        If mdlMain.dbEvacCloud Is Nothing OrElse Not mdlMain.dbEvacCloud.Logged OrElse String.IsNullOrEmpty(mdlMain.dbEvacCloud.SelectedUserUid) Then
            Return Nothing
        End If

        Dim users As List(Of FireBaseClient.UserAuth) = mdlMain.FirebaseGetUserAuthEntriesByAuthUser()
        If users Is Nothing OrElse users.Count = 0 Then
            Return Nothing
        End If

        ' Returns the first match, so with duplicate uids the earliest entry wins.
        Return users.FirstOrDefault(Function(u) u.userUid = mdlMain.dbEvacCloud.SelectedUserUid)
    End Function

    ''' <summary>
    ''' Chooses columns by profile. Manufacturers see the computed partner and account columns.
    ''' Every other profile sees parentName under the account header, and the second column is
    ''' hidden. Exceptions are swallowed, leaving the columns as they were.
    ''' </summary>
    Private Sub pUpdatePartnerColumnHeaderByProfile()
        Try
            ' A null profile is treated as an empty string, so it takes the non-manufacturer
            ' branch.
            If If(_userProfile, String.Empty).Equals(FireBaseClient.UserProfile.manufacturer.ToString, StringComparison.OrdinalIgnoreCase) Then
                Me.colUserSystemsPartner.HeaderText = My.Resources.StringResources.eCloudPartner
                Me.colUserSystemsPartner.DataPropertyName = "partnerDisplay"
                Me.colUserSystemsAccount.HeaderText = My.Resources.StringResources.eCloudCuenta
                Me.colUserSystemsAccount.DataPropertyName = "accountDisplay"
                Me.colUserSystemsAccount.Visible = True
            Else
                ' The partner column is reused here to show the account name.
                Me.colUserSystemsPartner.HeaderText = My.Resources.StringResources.eCloudCuenta
                Me.colUserSystemsPartner.DataPropertyName = "parentName"
                Me.colUserSystemsAccount.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Trims the uid and removes one leading apostrophe, then trims again. For example, "  'abc "
    ''' becomes "abc". Null or empty input gives an empty string.
    ''' </summary>
    Private Shared Function pNormalizePartnerUid(uid As String) As String
        If String.IsNullOrEmpty(uid) Then Return String.Empty
        Dim t As String = uid.Trim()
        If t.Length > 0 AndAlso t(0) = "'"c Then t = t.Substring(1).Trim()
        Return t
    End Function

    ''' <summary>
    ''' Indexes partners by exact uid with ordinal comparison. Entries with empty uids are skipped,
    ''' and the first entry wins on duplicates. A null list gives an empty dictionary.
    ''' </summary>
    Private Shared Function pBuildPartnersDictionary(partners As List(Of FireBaseClient.Partner)) As Dictionary(Of String, FireBaseClient.Partner)
        Dim dict As New Dictionary(Of String, FireBaseClient.Partner)(StringComparer.Ordinal)
        If partners Is Nothing Then Return dict
        For Each p As FireBaseClient.Partner In partners
            If String.IsNullOrEmpty(p.uid) Then Continue For
            ' The ContainsKey guard keeps the first partner for a duplicated uid instead of
            ' throwing.
            If Not dict.ContainsKey(p.uid) Then dict(p.uid) = p
        Next
        Return dict
    End Function

    ''' <summary>
    ''' Computes partnerDisplay and accountDisplay for one system from its parent chain. If the
    ''' parent account hangs directly off the fixed root uid, or the account or its parent is not in
    ''' the dictionary, the account name goes into the partner column and the account column is
    ''' empty. Otherwise the partner column shows the grandparent partner's name and the account
    ''' column shows the account name.
    ''' </summary>
    Private Shared Sub pApplyManufacturerEnrichmentForOneSystem(
            sys As UserCoreSystem,
            partnersByUid As Dictionary(Of String, FireBaseClient.Partner))
        If sys Is Nothing OrElse partnersByUid Is Nothing Then Exit Sub

        ' The fixed root uid literal is normalized the same way as the uids it is compared with.
        Dim rootUidNorm As String = pNormalizePartnerUid("xHD181uC2IkekvzKtFajdKBMNLMG")
        ' The exact, trimmed uid is used for dictionary lookups because the keys are stored
        ' unnormalized. The normalized form is used only for comparisons with the root.
        Dim parentUidExact As String = If(sys.parentUid, String.Empty).Trim()
        Dim parentUidNorm As String = pNormalizePartnerUid(parentUidExact)

        Dim accountName As String = If(sys.parentName, String.Empty).Trim()

        ' Caso A: cuenta colgando directamente de la raíz
        If parentUidNorm = rootUidNorm Then
            sys.partnerDisplay = accountName
            sys.accountDisplay = String.Empty
            Exit Sub
        End If

        ' An unknown parent account cannot be placed under a partner, so the system falls back to
        ' showing its own account as the partner.
        Dim accountPartner As FireBaseClient.Partner = Nothing
        partnersByUid.TryGetValue(parentUidExact, accountPartner)

        If accountPartner Is Nothing Then
            sys.partnerDisplay = accountName
            sys.accountDisplay = String.Empty
            Exit Sub
        End If

        ' The account's own parent is the root, so the account is itself the top-level partner.
        Dim accountParentUidNorm As String = pNormalizePartnerUid(If(accountPartner.parentUid, String.Empty).Trim())
        If accountParentUidNorm = rootUidNorm Then
            sys.partnerDisplay = accountName
            sys.accountDisplay = String.Empty
            Exit Sub
        End If

        ' Two levels deep: system, then account, then partner. For example, parent "A1" whose
        ' partner record has parentUid "P1" named "North" gives partnerDisplay "North" and
        ' accountDisplay as the system's parentName.
        Dim parentPartnerUid As String = If(accountPartner.parentUid, String.Empty).Trim()
        Dim parentPartner As FireBaseClient.Partner = Nothing
        partnersByUid.TryGetValue(parentPartnerUid, parentPartner)

        ' A missing grandparent leaves the partner column blank but still shows the account.
        sys.partnerDisplay = If(parentPartner IsNot Nothing, If(parentPartner.name, String.Empty).Trim(), String.Empty)
        sys.accountDisplay = accountName
    End Sub

    ''' <summary>
    ''' Applies the enrichment to every item in allItems, so filtered-out rows are covered too. The
    ''' caller holds sem.
    ''' </summary>
    Private Sub pApplyManufacturerEnrichmentFromCache(
        partnersByUid As Dictionary(Of String, FireBaseClient.Partner))

        If partnersByUid Is Nothing OrElse Me._userSystemsB Is Nothing Then Exit Sub

        For Each sys As UserCoreSystem In Me._userSystemsB.allItems
            pApplyManufacturerEnrichmentForOneSystem(sys, partnersByUid)
        Next
    End Sub

    ''' <summary>
    ''' Lazily filled partner index shared by the per-system update callbacks. It is reset to
    ''' Nothing whenever the account changes.
    ''' </summary>
    Private _cachedPartnersByUid As Dictionary(Of String, FireBaseClient.Partner) = Nothing
    ''' <summary>
    ''' Serializes the first partner fetch, so concurrent callbacks trigger only one database call.
    ''' </summary>
    Private ReadOnly semPartnersLoad As New SemaphoreSlim(1, 1)

    ''' <summary>
    ''' Double-checked cache: a fast path without the lock, then a recheck after acquiring
    ''' semPartnersLoad. A failed fetch caches an empty dictionary, so later calls return it without
    ''' retrying until the cache is reset.
    ''' </summary>
    Private Async Function pGetOrLoadPartnersByUidAsync() As Task(Of Dictionary(Of String, FireBaseClient.Partner))
        If Me._cachedPartnersByUid IsNot Nothing Then
            Return Me._cachedPartnersByUid
        End If
        Await semPartnersLoad.WaitAsync()
        Try
            If Me._cachedPartnersByUid IsNot Nothing Then
                Return Me._cachedPartnersByUid
            End If
            Try
                Dim partners As List(Of FireBaseClient.Partner) = Await mdlMain.FirebaseGetPartnersAsync()
                Me._cachedPartnersByUid = pBuildPartnersDictionary(partners)
            Catch
                ' Empty rather than Nothing, so callers always get a usable dictionary and
                ' enrichment falls back to the account name.
                Me._cachedPartnersByUid = pBuildPartnersDictionary(Nothing)
            End Try
            Return Me._cachedPartnersByUid
        Finally
            semPartnersLoad.Release()
        End Try
    End Function

    ''' <summary>
    ''' Coalesces refresh requests. Each call restarts the 80 ms UI timer, so a burst of 30 updates
    ''' arriving within 80 ms of each other ends in a single ResetBindings, 80 ms after the last
    ''' one.
    ''' </summary>
    Private Sub pScheduleDeferredDgvRefresh()
        If Me.tmrDeferDgvRefresh Is Nothing OrElse Me.IsDisposed Then
            Exit Sub
        End If
        ' Calls from the timer's pool thread hop to the UI thread, because a Windows Forms timer
        ' must be restarted on its owning thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New d(AddressOf Me.pScheduleDeferredDgvRefresh))
            Exit Sub
        End If
        ' Stop then Start resets the countdown. Calling Start alone on a running timer would not
        ' push the tick back.
        Me.tmrDeferDgvRefresh.Stop()
        Me.tmrDeferDgvRefresh.Start()
    End Sub

    ''' <summary>
    ''' A one-shot tick: the timer is stopped before the grid reset so it does not repeat.
    ''' </summary>
    Private Sub tmrDeferDgvRefresh_Tick(sender As Object, e As EventArgs) Handles tmrDeferDgvRefresh.Tick
        Me.tmrDeferDgvRefresh.Stop()
        If Me.IsDisposed Then Exit Sub
        Me.pResetDgvBindingSource()
    End Sub

    ''' <summary>
    ''' Fetches partners, caches the index, and enriches every loaded system under sem. Any
    ''' exception is swallowed, leaving the display columns as they were.
    ''' </summary>
    Private Async Function pEnrichUserCoreSystemsForManufacturerAsync() As Task
        Try
            Dim partners As List(Of FireBaseClient.Partner) = Await mdlMain.FirebaseGetPartnersAsync()
            ' With a null partner list, nothing is cached, so pGetOrLoadPartnersByUidAsync will
            ' still try to fetch later.
            If partners Is Nothing Then Exit Function

            Dim partnersByUid As Dictionary(Of String, FireBaseClient.Partner) = pBuildPartnersDictionary(partners)
            Me._cachedPartnersByUid = partnersByUid

            Await Me.sem.WaitAsync()
            Try
                Me.pApplyManufacturerEnrichmentFromCache(partnersByUid)
            Finally
                Me.sem.Release()
            End Try
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Hands navigation back to the main module, which decides what replaces this list.
    ''' </summary>
    Private Async Sub btnBackFromCloudConnectionSystems_Click(sender As Object, e As EventArgs) Handles btnBackFromCloudConnectionSystems.Click
        Await mdlMain.hGui_ECloudBackFromSystemsListAsync()
    End Sub
    ''' <summary>
    ''' Called for each changed key of the heartbeat config. Only "period" and "offset" are stored.
    ''' If the value fails to convert to UShort, both fields reset to 15 and 1.
    ''' </summary>
    Private Sub pUpdateHeartBeatConfig(itemUid As String, item As Object, action As FirebaseEventType)
        If itemUid = "period" Then
            Try
                coreSystemConnectionHeartBeatPeriod = CType(item, UShort)
            Catch ex As Exception
                coreSystemConnectionHeartBeatPeriod = 15
                coreSystemConnectionHeartBeatOffset = 1
            End Try
        ElseIf itemUid = "offset" Then
            Try
                coreSystemConnectionHeartBeatOffset = CType(item, UShort)
            Catch ex As Exception
                coreSystemConnectionHeartBeatPeriod = 15
                coreSystemConnectionHeartBeatOffset = 1
            End Try
        End If

        ' Recomputed on every call from both stored fields, whichever key changed. With period 15
        ' and offset 1 the threshold is 16 minutes.
        coreSystemConnectionCheckInterval = coreSystemConnectionHeartBeatPeriod + coreSystemConnectionHeartBeatOffset

    End Sub

    ''' <summary>
    ''' Handles an add, update or delete of one system from the list feed. Work is posted to the UI
    ''' thread and the method returns immediately. Null items are ignored.
    ''' </summary>
    Private Sub pUpdateUserCoreSystem(itemUid As String, item As FireBaseClient.System, action As FirebaseEventType)
        If item Is Nothing Then
            Exit Sub
        End If

        ' The async lambda runs on the UI thread, so awaits resume there and list edits happen on
        ' the thread that owns the grid.
        Me.BeginInvoke(
        New d(Async Sub()
                  Dim connDate As Date
                  Dim connected As Boolean = False
                  Dim connInfo As String = String.Empty

                  Try
                      ' Add or update path: compute the connected state from the system's state
                      ' record, then merge into allItems by uid under sem.
                      If action <> FirebaseEventType.Delete Then
                          ' On addition of a system or update of a system we check if the system is still in the database. If it is not found
                          ' it means that it has no connection and its connection date has expired and must be removed from firebase.system
                          ' firbase.system entries are removed by ecore when the connectionDate expires deleted or sth like that. 
                          ' Then we check if the connectionDate has not expired.
                          ' On some time the status on tha datagrid is going to be updated by the connection date checking timer

                          Dim systemState = Await mdlMain.FirebaseGetSystemStateAsync(item.uid)
                          ' Si no hay estado asociado lo pondremos a desconectado
                          ' vamos a intentar establecer si esta desconectado o no por otros medios con el parámetro connected = False
                          Dim dateNow As Date = DateTime.UtcNow
                          ' Starts disconnected. Only a parsable, recent lastConnectionDate sets
                          ' it to True.
                          connected = False

                          If systemState IsNot Nothing Then
                              ' systemState.lastConnectionDate is always universaltime 
                              If DateTime.TryParseExact(
                                    systemState.lastConnectionDate,
                                    "yyyy-MM-ddTHH:mm:ss.fffZ",
                                    CultureInfo.InvariantCulture,
                                    DateTimeStyles.AdjustToUniversal,
                                    connDate) = True Then
                                  ' Makes sure the comparison with UtcNow is UTC against UTC, so
                                  ' the minute difference does not shift by the local offset.
                                  If connDate.Kind <> DateTimeKind.Utc Then
                                      connDate = connDate.ToUniversalTime
                                  End If
                                  ' connDate must be UTC universaltime 
                                  If DateDiff(DateInterval.Minute, connDate, dateNow) >= coreSystemConnectionCheckInterval Then
                                      ' Last seen at least coreSystemConnectionCheckInterval
                                      ' minutes ago. With an interval of 16 minutes, a timestamp
                                      ' 20 minutes old lands here.
                                      connected = False
                                  Else
                                      connected = True
                                  End If
                              Else
                                  ' An unparsable date becomes Date(0), the minimum date, which
                                  ' the timer pass also treats as stale.
                                  connDate = New Date(0)
                                  connected = False
                              End If
                          Else
                              connDate = New Date(0)
                              connected = False
                          End If

                          ' The partner fetch happens before taking sem, so a slow network call
                          ' does not hold the list lock.
                          Dim partnersByUid As Dictionary(Of String, FireBaseClient.Partner) = Nothing
                          Dim isManufacturerProfile = If(Me._userProfile, String.Empty).Equals(FireBaseClient.UserProfile.manufacturer.ToString, StringComparison.OrdinalIgnoreCase)
                          If isManufacturerProfile Then
                              partnersByUid = Await Me.pGetOrLoadPartnersByUidAsync()
                          End If

                          ' Everything from the uid search to the add must happen under sem, or
                          ' two events for the same new uid could both miss the search and add
                          ' duplicates.
                          Await Me.sem.WaitAsync()
                          Try
                              ' Linear search of allItems by uid, across all systems rather than
                              ' only the filtered view.
                              Dim existingIndex As Integer = -1
                              For i As Integer = 0 To Me._userSystemsB.allItems.Count - 1
                                  If Me._userSystemsB.allItems(i).uid = item.uid Then
                                      existingIndex = i
                                      Exit For
                                  End If
                              Next

                              Dim affected As UserCoreSystem = Nothing
                              ' An existing row is updated field by field, so the grid keeps the
                              ' same object and its position.
                              If existingIndex >= 0 Then
                                  ' Ya existe: actualización IN-PLACE (no hay evento delete de por medio).
                                  Me._userSystemsB.allItems(existingIndex).serialNumber = item.serialNumber
                                  Me._userSystemsB.allItems(existingIndex).parentUid = item.parentUid
                                  Me._userSystemsB.allItems(existingIndex).parentName = item.parentName
                                  Me._userSystemsB.allItems(existingIndex).name = item.name
                                  Me._userSystemsB.allItems(existingIndex).disabled = item.disabled
                                  Me._userSystemsB.allItems(existingIndex).enabled = Not item.disabled
                                  Me._userSystemsB.allItems(existingIndex).expired = item.expired
                                  Me._userSystemsB.allItems(existingIndex).model = item.model
                                  Me._userSystemsB.allItems(existingIndex).coreSoftwareId = item.coreSoftwareId
                                  Me._userSystemsB.allItems(existingIndex).userGroups = item.userGroups
                                  Me._userSystemsB.allItems(existingIndex).coreSoftwareVersion = item.coreSoftwareVersion
                                  Me._userSystemsB.allItems(existingIndex).projectName = item.projectName
                                  Me._userSystemsB.allItems(existingIndex).country = item.country
                                  Me._userSystemsB.allItems(existingIndex).location = item.location
                                  Me._userSystemsB.allItems(existingIndex).comments = item.comments
                                  ' Arrancamos estados de conectividad UNA vez; los callbacks posteriores
                                  ' de pUpdateUserCoreSystemState mantienen lastConnectionDate/connected.
                                  Me._userSystemsB.allItems(existingIndex).lastConnectionDate = connDate
                                  ' These two fields are set again here on each update event, from
                                  ' the state record just read.
                                  Me._userSystemsB.allItems(existingIndex).connected = connected
                                  affected = Me._userSystemsB.allItems(existingIndex)
                              Else
                                  ' A new row starts with empty display columns. Enrichment below
                                  ' fills them for manufacturers.
                                  affected = New UserCoreSystem(item)
                                  affected.lastConnectionDate = connDate
                                  affected.connected = connected
                                  affected.enabled = Not item.disabled
                                  affected.accountDisplay = String.Empty
                                  affected.partnerDisplay = String.Empty
                                  Me._userSystemsB.Add(affected)
                                  ' Solo arrancamos la suscripción a estados de conectividad de una
                                  ' instalación nueva. En el skip de arriba NO se vuelve a suscribir,
                                  ' porque si lo hacemos crece el número de suscripciones que tenemos
                                  ' en firebase cada vez que se actualiza un sistema ya presente
                                  mdlMain.FirebaseSubscribeToUserSystemState(item.uid, AddressOf Me.pUpdateUserCoreSystemState)
                              End If

                              ' Como el updatecorebystemstate va con retardos y procesando en bruto además, tenemos que garantizar al menos que se actualice cuando 
                              ' se actualizan un coresystem del firebase.system
                              If isManufacturerProfile AndAlso partnersByUid IsNot Nothing AndAlso affected IsNot Nothing Then
                                  ' Enrichment runs again on every update, because a changed
                                  ' parentUid can move the system under a different partner.
                                  pApplyManufacturerEnrichmentForOneSystem(affected, partnersByUid)
                              End If
                          Catch ex As Exception

                          Finally
                              ' In the Finally so the grid and count refresh even if the merge
                              ' threw. The release comes last so sem is freed only once.
                              Me.pScheduleDeferredDgvRefresh()
                              Me.pUpdateSystemsCount()
                              Me.sem.Release()
                          End Try
                      Else
                          ' Delete path: drop the state subscription and remove the row, under
                          ' sem.
                          Await Me.sem.WaitAsync()
                          Try
                              ' Unsubscribed even if the row is not found, so a stray subscription
                              ' for the uid does not survive.
                              mdlMain.FirebaseUnsubscribeToUserSystemState(item.uid)
                              ' Buscamos en el databinding source coreSystems el que ha dado el delete y lo borramos
                              Dim foundIndex As Integer = -1
                              For i As Integer = 0 To Me._userSystemsB.allItems.Count - 1
                                  If Me._userSystemsB.allItems(i).uid = item.uid Then
                                      foundIndex = i
                                      Exit For
                                  End If
                              Next

                              ' RemoveAt works directly on allItems, so the removal applies
                              ' whether or not the row was visible under the current filter.
                              If foundIndex >= 0 Then
                                  Me._userSystemsB.allItems.RemoveAt(foundIndex)
                              End If

                          Catch ex As Exception

                          Finally
                              Me.pScheduleDeferredDgvRefresh()
                              Me.pUpdateSystemsCount()
                              Me.sem.Release()
                          End Try
                      End If
                  Catch ex As Exception
                  End Try
              End Sub))
    End Sub

    ''' <summary>
    ''' Per-system state callback. Only lastConnectionDate changes are handled. It recomputes that
    ''' system's connected flag on the UI thread under sem and ignores uids not in the list.
    ''' </summary>
    Private Sub pUpdateUserCoreSystemState(sysId As String, itemUid As String, item As Object, action As FirebaseEventType)
        If itemUid <> "lastConnectionDate" Then
            Exit Sub
        End If

        ' Marshalled like pUpdateUserCoreSystem, so the sem wait happens on the UI thread with
        ' WaitAsync.
        Me.BeginInvoke(
            New d(Async Sub()
                      If action = FirebaseEventType.InsertOrUpdate Then
                          Await Me.sem.WaitAsync()
                          Try
                              If (action <> FirebaseEventType.Delete) Then
                                  Dim indexFound As Integer = -1
                                  For i As Integer = 0 To Me._userSystemsB.allItems.Count - 1
                                      If Me._userSystemsB.allItems(i).uid = sysId Then
                                          indexFound = i
                                          Exit For
                                      End If
                                  Next
                                  If indexFound >= 0 Then
                                      Me._userSystemsB.allItems(indexFound).lastConnectionDate = item

                                      ' itemlastConnectionDate is always UTC

                                      Dim lastConnectionDate As DateTime

                                      Dim connDate As DateTime = DateTime.UtcNow
                                      ' itemlastConnectionDate has connected date of the core system
                                      Dim connected As Boolean = False

                                      Dim dtString As String

                                      ' The value may arrive as a Date or as a string. A Date is
                                      ' formatted with the same pattern the parse below expects,
                                      ' so both forms go through one parse path.
                                      If item.GetType() Is GetType(DateTime) OrElse item.GetType() Is GetType(Date) Then
                                          dtString = CType(item, Date).ToString("yyyy-MM-ddTHH:mm:ss.fffZ")

                                      ElseIf item.GetType IsNot GetType(String) Then
                                          ' Any other type throws inside the Try. The Finally
                                          ' still schedules a refresh and releases sem, and the
                                          ' row keeps the value assigned above.
                                          Throw New Exception("Invalid 'lastConnectionDate' format")
                                      Else
                                          dtString = CType(item, String)
                                      End If

                                      ' The same pattern and UTC handling as in
                                      ' pUpdateUserCoreSystem. A parse failure gives Date(0) and
                                      ' disconnected.
                                      If DateTime.TryParseExact(
                                          dtString,
                                          "yyyy-MM-ddTHH:mm:ss.fffZ",
                                          CultureInfo.InvariantCulture,
                                          DateTimeStyles.AdjustToUniversal,
                                          lastConnectionDate) = True Then

                                          If lastConnectionDate.Kind <> DateTimeKind.Utc Then
                                              lastConnectionDate = lastConnectionDate.ToUniversalTime
                                          End If
                                          ' lastConnectionDate is always UTC
                                          If DateDiff(DateInterval.Minute, lastConnectionDate, connDate) >= coreSystemConnectionCheckInterval Then
                                              connected = False
                                          Else
                                              connected = True
                                          End If
                                      Else
                                          connected = False
                                          lastConnectionDate = New Date(0)
                                      End If
                                      ' The parsed UTC date replaces the raw value, so the timer
                                      ' pass and the grid see a Date.
                                      Me._userSystemsB.allItems(indexFound).lastConnectionDate = lastConnectionDate
                                      Me._userSystemsB.allItems(indexFound).connected = connected

                                  End If
                              End If
                          Catch ex As Exception
                          Finally
                              Me.pScheduleDeferredDgvRefresh()
                              Me.sem.Release()
                          End Try
                      End If
                  End Sub))

    End Sub

    ''' <summary>
    ''' Variant of pUpdateUserCoreSystemState where item is a whole state object. Its
    ''' lastConnectionDate member is read late-bound and parsed with the same pattern and threshold.
    ''' </summary>
    Private Sub pUpdateUserCoreSystemsStateAll(sysId As String, itemUid As String, item As Object, action As FirebaseEventType)

        ' Lo hacemos así, porque si intentamos ejecutar un semaphor .wait fuera del invoke, se queda bloqueado y no vuelve a ejecutar nada,
        ' los eventos de firebase se quedan pillados y no se deshacen de ellos, y hay que liberar semaphors "a las bravas" o forzando un release

        Me.BeginInvoke(
            New d(Async Sub()
                      ' Only InsertOrUpdate events are processed. A delete of the state object
                      ' leaves the row unchanged.
                      If action = FirebaseEventType.InsertOrUpdate Then
                          Await Me.sem.WaitAsync()
                          Try
                              If (action <> FirebaseEventType.Delete) Then
                                  Dim indexFound As Integer = -1
                                  For i As Integer = 0 To Me._userSystemsB.allItems.Count - 1
                                      If Me._userSystemsB.allItems(i).uid = sysId Then
                                          indexFound = i
                                          Exit For
                                      End If
                                  Next
                                  If indexFound >= 0 Then
                                      ' item is late-bound here, so a missing lastConnectionDate
                                      ' member throws inside the Try and is swallowed.
                                      Me._userSystemsB.allItems(indexFound).lastConnectionDate = item.lastConnectionDate

                                      ' lastConnectionDate is always UTC
                                      Dim lastConnectionDate As DateTime

                                      Dim connDate As DateTime = DateTime.UtcNow
                                      ' lastConnectionDate has connected date of the core system
                                      Dim connected As Boolean = False

                                      ' Same parse and threshold rule as the other handlers: at
                                      ' least coreSystemConnectionCheckInterval minutes old means
                                      ' disconnected.
                                      If DateTime.TryParseExact(
                                          item.lastConnectionDate,
                                          "yyyy-MM-ddTHH:mm:ss.fffZ",
                                          CultureInfo.InvariantCulture,
                                          DateTimeStyles.AdjustToUniversal,
                                          lastConnectionDate) = True Then
                                          If lastConnectionDate.Kind <> DateTimeKind.Utc Then
                                              lastConnectionDate = lastConnectionDate.ToUniversalTime
                                          End If
                                          ' lastConnectionDate is always UTC
                                          If DateDiff(DateInterval.Minute, lastConnectionDate, connDate) >= coreSystemConnectionCheckInterval Then
                                              connected = False
                                          Else
                                              connected = True
                                          End If
                                      Else
                                          connected = False
                                          lastConnectionDate = New Date(0)
                                      End If
                                      Me._userSystemsB.allItems(indexFound).lastConnectionDate = lastConnectionDate
                                      Me._userSystemsB.allItems(indexFound).connected = connected

                                  End If
                              End If
                          Catch ex As Exception
                          Finally
                              Me.pScheduleDeferredDgvRefresh()
                              Me.sem.Release()
                          End Try
                      End If
                  End Sub))

    End Sub

    ''' <summary>
    ''' Full reload from Firebase. It rebuilds _userSystemsB from the fetched list, subscribes to
    ''' the state feed of each added system, and unsubscribes from any uid that disappeared. It
    ''' returns False when the fetch fails or returns Nothing, after emptying the list.
    ''' </summary>
    Private Async Function pUpdateUserSystems() As Task(Of Boolean)
        Dim result As Boolean = True
        Dim uCoreSystems As List(Of FireBaseClient.System) = Nothing
        ' Local lookup of last known connection info by uid, with ordinal comparison. A uid not
        ' present falls back to Date(0) and disconnected.
        Dim coreConn As New Dictionary(Of String, CoreConnectionInfo)(StringComparer.Ordinal)

        Dim coreLastConnDate As String = String.Empty
        Dim coreLastConnUTC As Date
        Dim coreConnected As Boolean = False
        Try
            ' On a fetch exception the list is emptied and the count updated, so the grid shows
            ' zero systems instead of stale ones.
            uCoreSystems = Await mdlMain.FirebaseGetSystemsAsync()
        Catch ex As Exception

            ' A blocking Wait here, unlike the WaitAsync used in the rest of the form.
            Me.sem.Wait()
            Try
                Me._userSystemsB.Clear()
                result = False
            Finally
                Me.pUpdateSystemsCount()
                Me.sem.Release()
            End Try
            Return result
        End Try

        ' Recover lost connection information with the connected and lastconnectiondate stored in the firebase.sysyems entry
        ' Because when we remove and readd all the systems to the datagrid, we must reafirm the last connected date and 
        ' coonnected state with the last informattion we had.
        Await Me.sem.WaitAsync()
        ' Replacing and rebuilding happen in one sem section, so callbacks never see a half-built
        ' list.
        Try
            Me._userSystems = uCoreSystems
            Me._userSystemsB.Clear()

            ' Primero eliminamos todo aquello que la base de datos contenía y hemos actualizado o eliminado
            Dim uCoreSystemsDict As New Dictionary(Of String, UserCoreSystem)

            ' A null response leaves the list empty and reports failure.
            If Me._userSystems Is Nothing Then

                result = False
            Else

                For Each ucs As UserCoreSystem In Me._userSystemsB
                    Try
                        If Not uCoreSystemsDict.ContainsKey(ucs.uid) Then
                            uCoreSystemsDict.Add(ucs.uid, ucs)
                        End If
                    Catch exAdd As Exception

                    End Try
                Next

                ' Starts as every uid already present. Each uid matched in the fetched list is
                ' removed from it, and what remains is deleted below.
                Dim coreSysUids As List(Of String) = uCoreSystemsDict.Keys.ToList

                Dim cs As CoreConnectionInfo
                ' Ahora añadimos los nuevos que no estaban en este datagrid
                For Each cs2 As FireBaseClient.System In Me._userSystems

                    ' Systems without stored connection info start at Date(0) and disconnected.
                    ' The state subscriptions and the timer pass correct this afterwards.
                    If coreConn.TryGetValue(cs2.uid, cs) = False Then
                        cs = New CoreConnectionInfo(New Date(0), False)
                    End If

                    coreLastConnUTC = cs.CoreLastConnUTC
                    coreConnected = cs.Conn

                    ' Existing row: only name, serial number and connection fields are refreshed
                    ' here. Other fields come from pUpdateUserCoreSystem events.
                    If uCoreSystemsDict.Keys.Contains(cs2.uid) Then
                        ' Hay que actualizar o deactivar (si está ya en uCoreSystemsDict)
                        uCoreSystemsDict(cs2.uid).name = cs2.name ' Actualizamos en este datagrid (uCoreSystemsDict = columnas datagrid) los valores anteriores.
                        uCoreSystemsDict(cs2.uid).serialNumber = cs2.serialNumber
                        uCoreSystemsDict(cs2.uid).lastConnectionDate = coreLastConnUTC
                        uCoreSystemsDict(cs2.uid).connected = coreConnected
                        coreSysUids.Remove(cs2.uid)
                    Else
                        ' Hay que activar (si no existe en uCoreSystemsDict y está creado en freobase system por tanto)
                        Dim newUCS As New UserCoreSystem(cs2)
                        ' A new row gets a state subscription straight away, so its
                        ' lastConnectionDate starts updating.
                        newUCS.lastConnectionDate = coreLastConnUTC
                        newUCS.connected = coreConnected
                        newUCS.enabled = Not cs2.disabled
                        Me._userSystemsB.Add(newUCS)
                        mdlMain.FirebaseSubscribeToUserSystemState(cs2.uid, AddressOf Me.pUpdateUserCoreSystemState)
                    End If
                Next

                ' Uids that were shown but are no longer returned are removed, and their state
                ' feeds are closed.
                For Each uid As String In coreSysUids
                    Me._userSystemsB.Remove(uCoreSystemsDict(uid))
                    mdlMain.FirebaseUnsubscribeToUserSystemState(uid)
                Next
            End If

        Catch ex As Exception
            ' Any failure during the rebuild leaves an empty list instead of a partial one.
            Me._userSystemsB.Clear()
            result = False
        Finally
            Me.pUpdateSystemsCount()
            Me.sem.Release()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Rebuilds everything for a newly selected account: drops the old subscriptions, reloads the
    ''' profile and systems, re-enriches, clears filters, rebinds, resubscribes, and shows the
    ''' panel. It exits if Load never created the list.
    ''' </summary>
    Friend Async Function pReloadSystemsAfterAccountChangeAsync() As Task
        If Me._userSystemsB Is Nothing Then
            Exit Function
        End If

        ' The list feed is closed first, so no add or update event races with the reload.
        mdlMain.FirebaseUnsubscribeToUserSystems()

        Dim systemUids As New List(Of String)

        ' Uids are snapshotted under sem, and unsubscribing is done outside the lock, as in
        ' pHideSystemsPanelForAccountSwitchAsync.
        Await Me.sem.WaitAsync()
        Try
            For Each system As UserCoreSystem In Me._userSystemsB.allItems
                systemUids.Add(system.uid)
            Next
        Finally
            Me.sem.Release()
        End Try

        For Each uid As String In systemUids
            mdlMain.FirebaseUnsubscribeToUserSystemState(uid)
        Next

        ' The new account may have a different profile, so the column layout is recomputed before
        ' rows are bound.
        Dim usr As FireBaseClient.UserProfile = Await mdlMain.FirebaseGetLoggedUserProfileAsync()
        Me._userProfile = usr.ToString
        Me.pUpdatePartnerColumnHeaderByProfile()

        Await Me.pUpdateUserSystems()

        ' The cache is cleared before enriching, so partners of the previous account are never
        ' reused.
        If Me._userProfile IsNot Nothing AndAlso Me._userProfile.Equals(FireBaseClient.UserProfile.manufacturer.ToString, StringComparison.OrdinalIgnoreCase) Then
            Me._cachedPartnersByUid = Nothing
            Await Me.pEnrichUserCoreSystemsForManufacturerAsync()
        End If

        Me.pClearFilters() ' Writes directrly to the filterList (BindingSource), to allItems
        ' Rebinding is needed because pHideSystemsPanelForAccountSwitchAsync set DataSource to
        ' Nothing.
        Me.pAttachDgvAndSortSystems()
        Me.pResetDgvBindingSource()
        Await mdlMain.FirebaseSubscribeToUserSystems(AddressOf pUpdateUserCoreSystem)

        ' If the form closed during one of the awaits above, it stops here without touching the
        ' labels or starting the disposed timer.
        If Me.IsDisposed OrElse Me._closing Then Exit Function

        Await Me.pBindUserProfileLabelsAsync()

        Me.pUpdateSystemsCount()

        ' Restarts the periodic connected check that the account switch stopped.
        tmrConn.Start()
        Me.pnlCloudConnectionSystems.Visible = True
        Me.pnlCloudConnectionSystems.Enabled = True
        Me.pnlCloudConnectionSystems.BringToFront()
    End Function

#Region "Search"

    ''' <summary>
    ''' Delay in milliseconds after the last keystroke before the filter runs, so typing "abc"
    ''' quickly filters once instead of three times.
    ''' </summary>
    Private Const cSEARCH_DEBOUNCE_MS As Integer = 200
    Private WithEvents tmrSearchDebounce As System.Windows.Forms.Timer
    Private _suppressSearchDebounce As Boolean
    ''' <summary>
    ''' Window in milliseconds used by pScheduleDeferredDgvRefresh to merge bursts of list changes
    ''' into one grid reset.
    ''' </summary>
    Private Const cDEFER_DGV_REFRESH_MS As Integer = 80
    Private WithEvents tmrDeferDgvRefresh As System.Windows.Forms.Timer

    ''' <summary>
    ''' Fires once per pause in typing. It stops itself so it does not repeat until the next
    ''' keystroke.
    ''' </summary>
    Private Async Sub tmrSearchDebounce_Tick(sender As Object, e As EventArgs) Handles tmrSearchDebounce.Tick
        Me.tmrSearchDebounce.Stop()
        Await Me.pApplySearchFilterExclusiveAsync()
    End Sub

    ''' <summary>
    ''' Re-filters under sem, so the filter never runs while a callback is editing the list. It
    ''' exits quietly before Load has created the binding objects.
    ''' </summary>
    Private Async Function pApplySearchFilterExclusiveAsync() As Task
        If Me._bsUserSystems Is Nothing OrElse Me._userSystemsB Is Nothing Then Exit Function

        Await Me.sem.WaitAsync()
        Try
            Me.dgvAllSystems.SuspendLayout()
            ' Disabling list-change events stops the grid from reacting to each item as the filter
            ' is applied. The single ResetBindings afterwards redraws everything once.
            Me._bsUserSystems.RaiseListChangedEvents = False
            Me.pApplyFilters()
            Me._bsUserSystems.RaiseListChangedEvents = True
            Me.dgvAllSystems.ResumeLayout()
            ' Called inside the lock, so the grid reset sees a stable list.
            Me.pResetDgvBindingSource()
        Finally
            Me.sem.Release()
        End Try
    End Function

    ''' <summary>
    ''' Clears the search and filters immediately, skipping the debounce delay.
    ''' </summary>
    Private Async Sub pbxClearFilter_Click(sender As Object, e As EventArgs) Handles pbxClearFilter.Click
        Me._suppressSearchDebounce = True
        Try
            Me.tmrSearchDebounce.Stop()
            Me.tbxSearch.Text = String.Empty
            Await Me.pApplySearchFilterExclusiveAsync()
        Finally
            Me._suppressSearchDebounce = False
        End Try
    End Sub

    ''' <summary>
    ''' Each keystroke restarts the debounce window. While _suppressSearchDebounce is set, text
    ''' changes made by code are ignored.
    ''' </summary>
    Private Sub tbxSearch_TextChanged(sender As Object, e As EventArgs) Handles tbxSearch.TextChanged
        If Me._suppressSearchDebounce Then
            Return
        End If
        Me.tmrSearchDebounce.Stop()
        Me.tmrSearchDebounce.Start()
    End Sub
    ''' <summary>
    ''' Shows all items by applying an always-true predicate. The callers handle locking and grid
    ''' refresh.
    ''' </summary>
    Private Sub pClearFilters()
        Me._userSystemsB.Filter(Function(p As UserCoreSystem) True)
        Me.pUpdateSystemsCount()
    End Sub
    ''' <summary>
    ''' Blank or whitespace search text shows everything. Otherwise the trimmed text is matched as a
    ''' substring against several fields.
    ''' </summary>
    Private Sub pApplyFilters()
        If Me._userSystemsB Is Nothing Then Exit Sub
        Dim needle As String = Me.tbxSearch.Text

        If String.IsNullOrWhiteSpace(needle) Then
            Me._userSystemsB.Filter(Function(p As UserCoreSystem) True)
        Else
            ' The trimmed term is captured once, so the predicate does not re-read the text box
            ' per item. Typing "  Madrid " searches for "Madrid".
            Dim term As String = needle.Trim()
            Me._userSystemsB.Filter(Function(p As UserCoreSystem) Me.fbFilterText(p, term))
        End If

        Me.pUpdateSystemsCount()
    End Sub
    ''' <summary>
    ''' Formats the resource string with the visible count and the total count, for example 3 and 10
    ''' when the filter hides 7 systems.
    ''' </summary>
    Private Sub pUpdateSystemsCount()
        lblSystemsCount.Text = String.Format(My.Resources.StringResources.eCloudMostrandoXdeYsistemas, Me._userSystemsB.Count, Me._userSystemsB.AllItemsCount)
    End Sub

    ''' <summary>
    ''' True if any of serial, name, parent name, project, country, location, partner display or
    ''' account display contains the needle, ignoring case. A null system gives False. An exception
    ''' while reading fields also gives False.
    ''' </summary>
    Private Function fbFilterText(s As UserCoreSystem, needle As String) As Boolean
        If s Is Nothing Then Return False
        If String.IsNullOrWhiteSpace(needle) Then Return True
        Try
            Return pFieldContains(s.serialNumber, needle) OrElse
                   pFieldContains(s.name, needle) OrElse
                   pFieldContains(s.parentName, needle) OrElse
                   pFieldContains(s.projectName, needle) OrElse
                   pFieldContains(s.country, needle) OrElse
                   pFieldContains(s.location, needle) OrElse
                   pFieldContains(s.partnerDisplay, needle) OrElse
                   pFieldContains(s.accountDisplay, needle)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A null field acts as an empty string. Ordinal ignore-case means "abc" matches "xABCx"
    ''' without culture rules.
    ''' </summary>
    Private Shared Function pFieldContains(field As String, needle As String) As Boolean
        Return (If(field, String.Empty)).IndexOf(needle, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

#End Region

    ''' <summary>
    ''' Connects to the single selected system. It rejects older Windows versions and disabled
    ''' systems, locks the UI behind a wait dialog during the connection, and on success publishes
    ''' the system's details to the main form and closes. On failure it tears the cloud connection
    ''' down and shows the error.
    ''' </summary>
    Private Async Sub btnCloudConnect_Click(sender As Object, e As EventArgs) Handles btnCloudConnect.Click
        If dgvAllSystems.SelectedRows.Count = 1 Then

            Dim selectedUCS As UserCoreSystem = CType(dgvAllSystems.SelectedRows(0).DataBoundItem, UserCoreSystem)

            If selectedUCS IsNot Nothing Then
                ' Checked before any UI is disabled, so rejecting here leaves the form fully
                ' usable.
                If mdlMain.fbCheckSOVersionLessThanWindows11() Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.ErrorConexiónCloudRequiereWindows11, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                If selectedUCS.disabled Then
                    clsNEOcGUI.foShowOkDialog(My.Resources.StringResources.eCloudErrorCoreSystemDisabled, STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)
                    Exit Sub
                End If

                Dim eConnResult As MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult
                Dim coreId As String

                ' Every control that could start another connection or change the selection is
                ' disabled until the attempt finishes.
                dgvAllSystems.Enabled = False
                btnBackFromCloudConnectionSystems.Enabled = False
                btnCloudConnect.Enabled = False
                tbxSearch.Enabled = False
                pbxClearFilter.Enabled = False

                ' Label for the wait message. A blank name falls back to the serial in angle
                ' brackets, so serial "123" shows as "<123>".
                If selectedUCS.name Is Nothing OrElse selectedUCS.name.Trim = String.Empty Then
                    coreId = "<" & selectedUCS.serialNumber & ">"
                Else
                    coreId = selectedUCS.name
                End If

                Dim message As String = My.Resources.StringResources.eCloudConectandoCon2 & vbCrLf & vbCrLf & coreId

                ' The form is disabled while the wait dialog shows and re-enabled right after the
                ' awaited connection returns.
                Me.Enabled = False

                ' Para no bloquear el running dialog durante el connection time
                clsNEOcGUI.pShowWaitDialog(message, STR_APP_NAME)

                Me._coreName = selectedUCS.name
                Me._coreSerialNumber = selectedUCS.serialNumber

                ' Initialization must run before pStartECloud.
                mdlMain.pInitECloud()

                ' Passes the selected user uid and the system's serial, uid and software version.
                ' The returned result chooses between the success and failure paths.
                eConnResult = Await mdlMain.pStartECloud(My.User.Name, cloudCred, mdlMain.dbEvacCloud.SelectedUserUid, selectedUCS.serialNumber, selectedUCS.uid, selectedUCS.coreSoftwareVersion)

                clsNEOcGUI.pHideWaitDialog()
                Me.Enabled = True

                ' OK comes from the imported TConnectionResult members.
                If eConnResult = OK Then

                    ' Empty fields are replaced by the lowercased NA resource in angle brackets,
                    ' so the main form never shows a blank value.
                    If selectedUCS.projectName = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreProject = "<" & My.Resources.StringResources.NA.ToLower & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreProject = selectedUCS.projectName
                    End If

                    If selectedUCS.country = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreCountry = "<" & My.Resources.StringResources.NA.ToLower & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreCountry = selectedUCS.country
                    End If

                    If selectedUCS.location = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreLocation = "<" & My.Resources.StringResources.NA.ToLower & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreLocation = selectedUCS.location
                    End If

                    If selectedUCS.parentName = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreParentName = "<" & My.Resources.StringResources.NA.ToLower & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreParentName = selectedUCS.parentName
                    End If

                    ' The selected user uid is remembered only after a successful connection.
                    If mdlMain.dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(mdlMain.dbEvacCloud.SelectedUserUid) Then
                        mdlMain.pRememberLastECloudFirebaseUserUid(mdlMain.dbEvacCloud.SelectedUserUid)
                    End If

                    ' Closes on success. The re-enable lines below then run on a closing form.
                    Me.Close()

                Else
                    ' Failure path: the cloud client is disabled before the error text is shown.
                    mdlMain.pDisableECloud()

                    clsNEOcGUI.foShowOkDialog(mdlMain.fbGetEcloudErrorString(eConnResult), STR_APP_NAME, clsFrmDialog.Image.Warning, "", False)

                End If

                ' Restores the controls disabled above, which keeps the form usable after a
                ' failure.
                dgvAllSystems.Enabled = True
                btnBackFromCloudConnectionSystems.Enabled = True
                btnCloudConnect.Enabled = True
                tbxSearch.Enabled = True
                pbxClearFilter.Enabled = True

            End If
            ' Set whenever exactly one row was selected, whatever the outcome.
            Me._cloud = True
        End If

    End Sub
    ''' <summary>
    ''' A double-click on a data row connects. Header double-clicks report RowIndex -1 and are
    ''' ignored.
    ''' </summary>
    Private Sub dgvAllSystems_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAllSystems.CellDoubleClick
        If e.RowIndex >= 0 Then
            btnCloudConnect_Click(Me.btnCloudConnect, New EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Enter without modifiers connects on key release. KeyDown already suppressed the grid's
    ''' default move to the next row.
    ''' </summary>
    Private Sub dgvAllSystems_KeyUp(sender As Object, e As KeyEventArgs) Handles dgvAllSystems.KeyUp
        If e.KeyCode = Keys.Enter And e.Modifiers = Keys.None Then
            btnCloudConnect_Click(Me.btnCloudConnect, New EventArgs())
            e.Handled = True
            dgvAllSystems.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Suppressing the press stops Enter from moving the selection down before KeyUp connects to
    ''' the selected row.
    ''' </summary>
    Private Sub dgvAllSystems_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvAllSystems.KeyDown
        If e.KeyCode = Keys.Enter And e.Modifiers = Keys.None Then
            e.SuppressKeyPress = True
        End If
    End Sub
    ''' <summary>
    ''' Connect is enabled only with exactly one selected row, matching the check at the start of
    ''' btnCloudConnect_Click.
    ''' </summary>
    Private Sub dgvAllSystems_SelectionChanged(sender As Object, e As EventArgs) Handles dgvAllSystems.SelectionChanged
        If dgvAllSystems.SelectedRows.Count = 1 Then
            btnCloudConnect.Enabled = True
        Else
            btnCloudConnect.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs on a pool thread every 5 seconds. It re-evaluates each system's connected flag against
    ''' the threshold, so rows go offline even when no Firebase event arrives. It then restarts
    ''' itself unless the form is closing.
    ''' </summary>
    Private Async Sub hTmrConnected()

        ' Stopped during the pass so passes never overlap. Restarting happens at the end of the
        ' method, which keeps the 5 seconds between passes.
        tmrConn.Stop()

        ' Waits at most 1 ms. If a callback holds sem, this pass is skipped rather than blocking a
        ' pool thread, and the next pass tries again.
        Dim semAcquired As Boolean = Await Me.sem.WaitAsync(1)

        If semAcquired Then
            Dim updated As Boolean = False
            Try

                Dim connDate As Date

                Dim dateNow As DateTime = DateTime.UtcNow

                Dim coreConn As Boolean = False

                ' All items are checked, not just the filtered view, so hidden rows also stay
                ' current.
                For i As Integer = 0 To Me._userSystemsB.allItems.Count - 1

                    If Date.TryParse(Me._userSystemsB.allItems(i).lastConnectionDate, connDate) = True Then
                        ' Same rule as the feed handlers: a gap of at least the threshold in
                        ' minutes means offline. With a threshold of 16, a system last seen 16 or
                        ' more minutes ago is flipped to disconnected.
                        If DateDiff(DateInterval.Minute, connDate, dateNow) >= coreSystemConnectionCheckInterval Then
                            coreConn = False
                        Else
                            coreConn = True
                        End If

                    Else
                        coreConn = False
                    End If

                    ' Only real changes are written and counted, so a pass with no changes causes
                    ' no grid refresh.
                    If Me._userSystemsB.allItems(i).connected <> coreConn Then
                        updated = True
                        Me._userSystemsB.allItems(i).connected = CBool(coreConn)

                    End If
                Next

            Catch ex As Exception

            Finally
                ' The refresh request is posted to the UI thread. The disposal check avoids
                ' BeginInvoke on a dead form.
                If Not Me.IsDisposed Then
                    If updated Then
                        Me.BeginInvoke(New d(AddressOf pScheduleDeferredDgvRefresh))
                    End If
                End If
                Me.sem.Release()
            End Try
        End If
        ' The restart is taken under the same lock as FormClosing's stop and dispose, so a pass
        ' finishing during close cannot start a disposed timer.
        SyncLock Me.tmrConnLock
            If Not Me._closing Then tmrConn.Start()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Calls ResetBindings on the grid while keeping the user's view. It records the first visible
    ''' row and column and the current cell, resets, then restores each value that is still in range
    ''' after the list changed.
    ''' </summary>
    Private Sub pResetDgvBindingSource()
        ' Restoring the scroll position while the user drags the scrollbar would fight the drag,
        ' so it is skipped.
        Dim canRestore As Boolean = Not MouseIsDown
        Dim isErrorObraining As Boolean
        Dim firstDisplayedRow As Integer
        Dim firstDisplayedColumn As Integer
        Dim hasCurrentCell As Boolean
        Dim currentColumn As Integer
        Dim currentRow As Integer
        ' Reading these properties can throw while the grid is in transition. In that case the
        ' restore step is skipped and the reset still happens.
        If canRestore Then
            Try
                firstDisplayedRow = dgvAllSystems.FirstDisplayedScrollingRowIndex
                firstDisplayedColumn = dgvAllSystems.FirstDisplayedScrollingColumnIndex
                hasCurrentCell = (dgvAllSystems.CurrentCell IsNot Nothing)
                If hasCurrentCell Then
                    currentColumn = dgvAllSystems.CurrentCell.ColumnIndex
                    currentRow = dgvAllSystems.CurrentCell.RowIndex
                End If
            Catch ex As Exception
                isErrorObraining = True
            End Try
        End If
        ' False means the list structure may have changed, not just item values, so the grid
        ' re-reads every row.
        _bsUserSystems.ResetBindings(False)
        If canRestore AndAlso Not isErrorObraining Then
            ' Bounds are rechecked against the new row and column counts. For example, current row
            ' 12 is skipped if the filter left only 5 rows.
            If hasCurrentCell AndAlso _
               currentRow < dgvAllSystems.Rows.Count AndAlso currentRow >= 0 AndAlso _
               currentColumn < dgvAllSystems.Columns.Count AndAlso currentColumn >= 0 Then
                dgvAllSystems.CurrentCell = dgvAllSystems.Rows(currentRow).Cells(currentColumn)
            End If
            ' FirstDisplayedScrollingRowIndex can be -1 when no rows are shown, so negative values
            ' are not restored.
            If firstDisplayedRow >= 0 AndAlso firstDisplayedRow < dgvAllSystems.Rows.Count Then
                dgvAllSystems.FirstDisplayedScrollingRowIndex = firstDisplayedRow
            End If
            If firstDisplayedColumn >= 0 AndAlso firstDisplayedColumn < dgvAllSystems.Columns.Count Then
                dgvAllSystems.FirstDisplayedScrollingColumnIndex = firstDisplayedColumn
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tells the grid not to throw on binding or format errors, so a bad value leaves the cell as
    ''' is instead of showing an error dialog.
    ''' </summary>
    Private Sub pDgvDataError(sender As Object, e As DataGridViewDataErrorEventArgs)
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Stops all timers before the form goes away. The Windows Forms timers are set to Nothing, so
    ''' pScheduleDeferredDgvRefresh and the debounce path return early afterwards.
    ''' </summary>
    Private Sub frmECloud_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Setting _closing and disposing the timer under tmrConnLock pairs with the locked restart
        ' at the end of hTmrConnected.
        SyncLock Me.tmrConnLock
            Me._closing = True
            Me.tmrConn.Stop()
            Me.tmrConn.Dispose()
        End SyncLock
        ' The null check guards against a second close, where the timer was already set to
        ' Nothing.
        If Me.tmrSearchDebounce IsNot Nothing Then
            Me.tmrSearchDebounce.Stop()
            Me.tmrSearchDebounce.Dispose()
            Me.tmrSearchDebounce = Nothing
        End If
        If Me.tmrDeferDgvRefresh IsNot Nothing Then
            Me.tmrDeferDgvRefresh.Stop()
            Me.tmrDeferDgvRefresh.Dispose()
            Me.tmrDeferDgvRefresh = Nothing
        End If
    End Sub

End Class

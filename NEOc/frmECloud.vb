' Lists the cloud-linked systems of the signed-in user in a grid, keeps them updated from live
' streams, filters them by a search box and connects to the chosen one. pLoadSystemsAsync gets a
' source from SystemsSourceFactory, fills _store and starts background streaming, which feeds
' change records into _pending from other threads. On the UI thread, tmrDeferDgvRefresh drains
' that queue into the store, and tmrConn recalculates connection flags. Search edits are
' debounced, and pApplySearchFilterAsync filters a snapshot off the UI thread before applying the
' result to the bound list. _loadVersion, _searchVersion, _store.SearchRevision and the reference
' check in pSourceIsCurrent let stale loads, searches and callbacks drop their results, and
' pStopSystemsAsync tears everything down before any reload.
Imports FireBaseClient
Imports MELDAREL.eCloud
Imports MELDAREL.eCloud.L4ToGrpc
Imports NEOc.My.Resources
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class frmECloud

#Region "Variables globales"

    ''' <summary>
    ''' Imports the GDI function that builds a rounded-rectangle region from the four corner
    ''' coordinates and the ellipse width and height of the corners, and returns its handle.
    ''' </summary>
    <DllImport("Gdi32.dll", EntryPoint:="CreateRoundRectRgn")>
    Private Shared Function CreateRoundRectRgn(ByVal nLeftRect As Integer,
                                               ByVal nTopRect As Integer,
                                               ByVal nRightRect As Integer,
                                               ByVal nBottomRect As Integer,
                                               ByVal nWidthEllipse As Integer,
                                               ByVal nHeightEllipse As Integer) As IntPtr
    End Function

    ' Condición para restringir el tamaño de las ventanas.
    Private Shared MouseIsDown As Boolean = False

    ''' <summary>
    ''' Holds every loaded system plus the filtered VisibleItems list the grid shows. Callers
    ''' compare SearchRevision before and after an update to tell whether the filter has to run
    ''' again.
    ''' </summary>
    Private _store As ECloudSystemsStore
    ''' <summary>
    ''' The session that is live now. pSourceIsCurrent compares against this reference, so callbacks
    ''' and awaits that belong to a replaced or stopped source stop doing work.
    ''' </summary>
    Private _source As IECloudSystemsSource
    ''' <summary>
    ''' A queue that stream callbacks fill from worker threads and that tmrDeferDgvRefresh_Tick
    ''' drains on the UI thread. Each load creates a new one, so callbacks from an earlier session
    ''' can only write into the old object their closures captured.
    ''' </summary>
    Private _pending As ECloudPendingChanges
    ''' <summary>
    ''' Linked to the source's token and cancelled by pStopSystemsAsync, which ends the streaming
    ''' and subscription loops started for that session.
    ''' </summary>
    Private _lifetime As CancellationTokenSource
    Private _searchCancellation As CancellationTokenSource
    ''' <summary>
    ''' Each load, each form close and each account switch increments this value. A load that finds
    ''' a different value after an await abandons its work.
    ''' </summary>
    Private _loadVersion As Integer
    ''' <summary>
    ''' Each search edit, each clear and each stop increments this value. A filter result computed
    ''' under an older value is thrown away.
    ''' </summary>
    Private _searchVersion As Integer
    ''' <summary>
    ''' Set whenever the visible list may no longer match the data, search text or sort. The refresh
    ''' tick reads it to decide whether to start a new filter pass.
    ''' </summary>
    Private _searchDirty As Boolean
    Private _debouncing As Boolean
    Private _searchRunning As Boolean
    Private _appliedSearchText As String = String.Empty
    Private _backgroundTask As Task
    ''' <summary>
    ''' True while a filter result is being applied to the grid, so SelectionChanged does not
    ''' override the connect-button state that the filter code sets itself.
    ''' </summary>
    Private _applyingSystemsView As Boolean
    Private _retrySystemsButton As Button
    ''' <summary>
    ''' Together with the next four fields, these are counters and timestamps used only for the
    ''' periodic trace diagnostics.
    ''' </summary>
    Private _structuralRefreshes As Long
    Private _discardedSearches As Long
    Private _processedChanges As Long
    Private _queuePeak As Integer
    Private _lastDiagnosticUtc As Date
    ''' <summary>
    ''' Maps each uid to True for "subscribe to its state" or False for "unsubscribe". Stream
    ''' callbacks write the entries and pRunIndividualSubscriptionsAsync consumes them.
    ''' </summary>
    Private _subscriptionRequests As ConcurrentDictionary(Of String, Boolean)
    ''' <summary>
    ''' Holds heartbeat parts under the keys "period" and "offset" until the refresh tick removes
    ''' and applies them.
    ''' </summary>
    Private _heartbeatChanges As ConcurrentDictionary(Of String, UShort)
    ''' <summary>
    ''' Creates the systems source that each load uses. It is Friend so that another source can be
    ''' plugged in, and pInitializeSystemsRuntime sets the default.
    ''' </summary>
    Friend Property SystemsSourceFactory As Func(Of Task(Of IECloudSystemsSource))

    ''' <summary>
    ''' Runs once from the constructor. It binds _bsUserSystems to VisibleItems, so the grid always
    ''' shows the filtered list, and it makes any sort change mark the search as dirty.
    ''' </summary>
    Private Sub pInitializeSystemsRuntime()
        _store = New ECloudSystemsStore()
        _pending = New ECloudPendingChanges()
        _subscriptionRequests = New ConcurrentDictionary(Of String, Boolean)(StringComparer.Ordinal)
        _heartbeatChanges = New ConcurrentDictionary(Of String, UShort)(StringComparer.Ordinal)
        _bsUserSystems = New BindingSource() With {.DataSource = _store.VisibleItems}
        AddHandler _store.SortChanged, AddressOf pSystemsSortChanged
        SystemsSourceFactory = Function() ECloudSystemsSource.CreateAsync(dbEvacCloud)
        ' The connection check runs every cCORE_CONNECTION_CHECKING_PERIOD milliseconds, which is
        ' 5000, that is every 5 seconds.
        tmrConn.Interval = cCORE_CONNECTION_CHECKING_PERIOD
    End Sub

    ''' <summary>
    ''' A source counts as current only when it is the same instance as _source, reports IsCurrent,
    ''' and the form is neither disposed nor being disposed.
    ''' </summary>
    Private Function pSourceIsCurrent(source As IECloudSystemsSource) As Boolean
        Return source IsNot Nothing AndAlso Object.ReferenceEquals(source, _source) AndAlso
               source.IsCurrent AndAlso Not IsDisposed AndAlso Not Disposing
    End Function

    ''' <summary>
    ''' When the source has no selected account, the name and account labels are left empty here,
    ''' and pLoadUserLabelsAsync fills them later from the user record.
    ''' </summary>
    Private Sub pBindUserProfileLabels(source As IECloudSystemsSource)
        lblECloudUserEmail.Text = My.User.Name
        lblEcloudUserProfile.Text = _userProfile
        Dim account = source.SelectedAccount
        lblECloudUserName.Text = If(account?.userName, String.Empty)
        lblECloudUserAccount.Text = If(account?.partnerName, String.Empty)
    End Sub

    ''' <summary>
    ''' Enriches a copy of the item so that the stored item changes only through UpdateDisplays. It
    ''' does nothing until the partners dictionary has been loaded.
    ''' </summary>
    Private Sub pEnrichSystem(item As UserCoreSystem)
        If item Is Nothing OrElse _cachedPartnersByUid Is Nothing Then Return
        Dim enriched As New UserCoreSystem(item)
        pApplyManufacturerEnrichmentForOneSystem(enriched, _cachedPartnersByUid)
        _store.UpdateDisplays(item.uid, enriched.partnerDisplay, enriched.accountDisplay)
    End Sub

    ''' <summary>
    ''' These three profiles first try a single subscription covering all system states. Every other
    ''' profile subscribes to each system's state on its own.
    ''' </summary>
    Private Shared Function pUsesAllStates(profile As UserProfile) As Boolean
        Return profile = UserProfile.distributor OrElse
               profile = UserProfile.reseller OrElse
               profile = UserProfile.manufacturer
    End Function

    ''' <summary>
    ''' Turns a Date into UTC ISO-8601 text with milliseconds and a trailing Z. A string is passed
    ''' through unchanged, and any other type, including Nothing, gives an empty string.
    ''' </summary>
    Private Shared Function pStateDate(value As Object) As String
        If TypeOf value Is Date Then
            Return CDate(value).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ss.fffZ", Globalization.CultureInfo.InvariantCulture)
        End If
        Return If(TryCast(value, String), String.Empty)
    End Function

    ''' <summary>
    ''' Runs every 80 ms. It applies pending heartbeat parts first, so the state changes drained in
    ''' the same tick are judged with the current check interval.
    ''' </summary>
    Private Sub tmrDeferDgvRefresh_Tick(sender As Object, e As EventArgs) Handles tmrDeferDgvRefresh.Tick
        If Not pSourceIsCurrent(_source) Then Return
        Dim changedIntervalPart As UShort
        If _heartbeatChanges.TryRemove("period", changedIntervalPart) Then
            coreSystemConnectionHeartBeatPeriod = changedIntervalPart
        End If
        If _heartbeatChanges.TryRemove("offset", changedIntervalPart) Then
            coreSystemConnectionHeartBeatOffset = changedIntervalPart
        End If
        ' The check interval is period plus offset, capped at 65535 so that CUShort cannot
        ' overflow. With the defaults 15 and 1 it is 16.
        coreSystemConnectionCheckInterval = CUShort(Math.Min(65535,
                                                             CInt(coreSystemConnectionHeartBeatPeriod) +
                                                             coreSystemConnectionHeartBeatOffset))
        Dim previousRevision = _store.SearchRevision
        _queuePeak = Math.Max(_queuePeak, _pending.Count)
        Dim turnWatch = Stopwatch.StartNew()
        Dim processed = 0
        ' Each tick handles at most 100 drains of one entry, or about 8 ms of work, whichever
        ' limit comes first. Anything left waits for later ticks, so a burst of changes does not
        ' freeze the UI.
        While processed < 100 AndAlso turnWatch.ElapsedMilliseconds < 8
            Dim changes = _pending.Drain(1)
            If changes.Count = 0 Then Exit While
            For Each change In changes
                ' Removal, upsert and state are applied in that order, so one change that carries
                ' both a delete and new metadata ends with the system present again.
                If change.IsDeleted Then _store.Remove(change.Uid)
                If change.Metadata IsNot Nothing Then
                    _store.Upsert(change.Metadata)
                    Dim item As UserCoreSystem = Nothing
                    ' Enrichment runs again after each upsert, so the partner and account columns
                    ' follow the new metadata.
                    If _store.TryGet(change.Uid, item) Then pEnrichSystem(item)
                End If
                If change.HasState Then _store.ApplyState(change.Uid, change.LastConnectionDate,
                                                         coreSystemConnectionCheckInterval, Date.UtcNow)
            Next
            processed += 1
        End While
        ' Any change to the searchable data means the current visible list may be stale.
        If previousRevision <> _store.SearchRevision Then _searchDirty = True
        _processedChanges += processed
        If (Date.UtcNow - _lastDiagnosticUtc).TotalSeconds >= 5 Then
            Trace.WriteLine($"[eCloud] processed={_processedChanges} pending={_pending.Count} queue_peak={_queuePeak} structural={_structuralRefreshes}")
            _lastDiagnosticUtc = Date.UtcNow
        End If
        ' A new filter pass starts only when no debounce is pending, because the debounce tick
        ' will run its own pass, and when no pass is already running, because a running pass that
        ' sees a revision change marks the search dirty again.
        If _searchDirty AndAlso Not _debouncing AndAlso Not _searchRunning Then
            _backgroundTask = pObserveBackgroundAsync(pApplySearchFilterAsync())
        End If
        pUpdateSystemsCount()
    End Sub

    ''' <summary>
    ''' Time passing alone can turn a system from connected to disconnected without any new event,
    ''' so connection flags are recalculated every 5 s.
    ''' </summary>
    Private Sub hTmrConnected(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrConn.Tick
        If pSourceIsCurrent(_source) Then
            Dim previousRevision = _store.SearchRevision
            _store.RecalculateConnections(coreSystemConnectionCheckInterval, Date.UtcNow)
            If previousRevision <> _store.SearchRevision Then _searchDirty = True
        End If
    End Sub

    Private Sub pSystemsSortChanged(sender As Object, e As EventArgs)
        _searchDirty = True
    End Sub

    ''' <summary>
    ''' Each keystroke cancels any running filter, invalidates its result by bumping _searchVersion
    ''' and restarts the 200 ms debounce. The filter therefore runs only after typing pauses.
    ''' Programmatic text changes set _suppressSearchDebounce to skip all of this.
    ''' </summary>
    Private Sub tbxSearch_TextChanged(sender As Object, e As EventArgs) Handles tbxSearch.TextChanged
        If _suppressSearchDebounce Then Return
        _searchVersion += 1
        If _searchCancellation IsNot Nothing Then _searchCancellation.Cancel()
        _debouncing = True
        tmrSearchDebounce.Stop()
        tmrSearchDebounce.Start()
    End Sub

    ''' <summary>
    ''' Fills the count label's format string with the visible count first and the total stored
    ''' count second.
    ''' </summary>
    Private Sub pUpdateSystemsCount()
        lblSystemsCount.Text = String.Format(StringResources.eCloudMostrandoXdeYsistemas,
                                             _store.VisibleItems.Count, _store.Count)
    End Sub

    Friend Function pReloadSystemsAfterAccountChangeAsync() As Task
        Return pLoadSystemsAsync()
    End Function

    ''' <summary>
    ''' Incrementing _loadVersion makes any load still in flight abandon its work. The stop is
    ''' started but not awaited, and the timers, search cancellation and binding source are disposed
    ''' right after it starts.
    ''' </summary>
    Private Sub frmECloud_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Interlocked.Increment(_loadVersion)
        _backgroundTask = pObserveBackgroundAsync(pStopSystemsAsync())
        tmrConn.Dispose()
        If tmrSearchDebounce IsNot Nothing Then tmrSearchDebounce.Dispose()
        If tmrDeferDgvRefresh IsNot Nothing Then tmrDeferDgvRefresh.Dispose()
        If _searchCancellation IsNot Nothing Then _searchCancellation.Dispose()
        _bsUserSystems.Dispose()
    End Sub

#End Region

#Region "Métodos rutina para constructor de formas"

    Private Const cSEARCH_DEBOUNCE_MS As Integer = 200
    Private WithEvents tmrSearchDebounce As System.Windows.Forms.Timer
    Private _suppressSearchDebounce As Boolean
    Private Const cDEFER_DGV_REFRESH_MS As Integer = 80
    Private WithEvents tmrDeferDgvRefresh As System.Windows.Forms.Timer
    ''' <summary>
    ''' Built only for the distributor profile in pLoadPartnersAsync. While it is Nothing,
    ''' pEnrichSystem does nothing.
    ''' </summary>
    Private _cachedPartnersByUid As Dictionary(Of String, FireBaseClient.Partner) = Nothing
    Private WithEvents tmrConn As New System.Windows.Forms.Timer()

	Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' O se usa autosize o se definen los tamaños de ambos a mano en el VB
        Me.AutoSize = False

        ' Por temas que no resuelvo de fonts se hace a mano
        For Each ctrl In Me.Controls
            ' Because ctrl is typed Object here, setting font is resolved by late binding on each
            ' control.
            ctrl.font = CustomFont.GetInstance(9, FontStyle.Regular)
        Next

		AddHandler dgvAllSystems.DataError, AddressOf pDgvDataError

		' All three panels start hidden and disabled. A successful load shows the systems panel.
		pnlCloudConnectionSystems.Visible = False
		pnlChooseConnection.Visible = False
		pnlChooseConnection.Enabled = False
		pnlCloudConnectionLogin.Visible = False
		pnlCloudConnectionLogin.Enabled = False
		' The loading panel has to exist before pLoadSystemsAsync writes to its label and its
		' retry button.
		pCreateLoadingSystemsPanel()

        pInitializeSystemsRuntime()

        ' Both timers start disabled. The search box restarts the debounce timer, and a successful
        ' load starts the refresh timer.
        tmrSearchDebounce = New System.Windows.Forms.Timer() With {.Interval = cSEARCH_DEBOUNCE_MS, .Enabled = False}
        tmrDeferDgvRefresh = New System.Windows.Forms.Timer() With {.Interval = cDEFER_DGV_REFRESH_MS, .Enabled = False}
        lblECloudUserName.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserNameLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblECloudUserEmail.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserEmailLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblECloudUserAccount.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserAccountLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)
        lblEcloudUserProfile.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        lblECloudUserProfileLabel.Font = CustomFont.GetInstance(9, FontStyle.Bold)

        pApplyECloudLocalizedTexts()
    End Sub

    ''' <summary>
    ''' Aplica los textos traducibles de la forma y sus controles según el idioma activo.
    ''' </summary>
    Private Sub pApplyECloudLocalizedTexts()
        Me.Text = StringResources.eCloudFormCaption

        'Banner (aparece en dos label – compartida)
        lblCloudConnection1.Text = StringResources.eCloudBannerTitulo
        lblCloudConnection2.Text = StringResources.eCloudBannerTitulo

        'Panel de elección de modo y botones de modo
        lblConnectionMode.Text = StringResources.eCloudTituloModoConexionMayus
        lblECoreSystemsList.Text = StringResources.eCloudListaDispositivosEvacUsuario
        ' The count label stays empty until the first load calls pUpdateSystemsCount.
        lblSystemsCount.Text = String.Empty
        lblCloudConnectionUser.Text = StringResources.eCloudUsuario
        lblCloudConnectionPass.Text = StringResources.eCloudPassword

        ' Botones compartidos del panel de login
        btnCloudLogin.Text = StringResources.eCloudAutenticar
        btnBackFromCloudConnectionLogin.Text = StringResources.eCloudAtras

        ' Botones compartidos del panel de listado de sistemas
        btnCloudConnect.Text = StringResources.eCloudConectarConSistemaECore
        btnBackFromCloudConnectionSystems.Text = StringResources.eCloudAtras
        btnCloudConnection.Text = StringResources.eCloudModoECloud
        btnLocalConnection.Text = StringResources.eCloudModoRedLocal

        ' Labels descriptivos del panel inferior de datos de usuario
        lblECloudUserNameLabel.Text = StringResources.Usuario & ":"
        lblECloudUserEmailLabel.Text = StringResources.Email & ":"
        lblECloudUserAccountLabel.Text = StringResources.eCloudCuenta & ":"
        lblECloudUserProfileLabel.Text = StringResources.Perfil & ":"

        ' Cabeceras del grid de sistemas
        colUserSystemsUid.HeaderText = StringResources.Uid
        colUserSystemsPartner.HeaderText = StringResources.eCloudPartner
        colUserSystemsAccount.HeaderText = StringResources.eCloudCuenta
        colUserSystemsName.HeaderText = StringResources.Nombre
        colUserSystemsProject.HeaderText = StringResources.Proyecto
        colUserSystemsCountry.HeaderText = StringResources.eCloudColumnaPais
        colUserSystemsLocation.HeaderText = StringResources.eCloudColumnaUbicacion
        colUserSystemsSerialNumber.HeaderText = StringResources.NúmeroDeSerie
        colUserSystemsVersion.HeaderText = StringResources.Versión
        colUserSystemsLastSeen.HeaderText = StringResources.eCloudColumnaUltimaConexion
        colUserSystemsConnected.HeaderText = StringResources.eCloudColumnaConectado
        colUserSystemsEnabled.HeaderText = StringResources.Habilitado
        colUserSystemsExpired.HeaderText = StringResources.eCloudColumnaExpirado
    End Sub

    Private Sub frmECloud_Resize(sender As Object, e As EventArgs) Handles Me.Resize
		' The loading panel is recentred on resize only while it is showing. pLoadSystemsAsync
		' centres it again each time it is shown.
		If pnlLoadingSystems IsNot Nothing AndAlso pnlLoadingSystems.Visible Then
			pPositionLoadingSystemsPanel()
		End If
    End Sub

    Private Sub Scrollbar_MouseLeave(sender As Object, e As EventArgs)

        ' MouseLeave always resets the flag to "not down".
        MouseIsDown = False

    End Sub

    Private Sub Scrollbar_MouseCaptureChanged(sender As Object, e As EventArgs)

        ' Mouse capture changes both when a button is pressed and when it is released, so toggling
        ' the flag follows the button state between those events.
        MouseIsDown = Not MouseIsDown

    End Sub

    Private Sub dgvAllSystems_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvAllSystems.CellPainting

        'dibuja una línea de color debajo de cada cabecera de la grilla
        If e.RowIndex = -1 AndAlso e.ColumnIndex >= 0 Then

            ' Header cells are painted without the border part, and a 1-pixel black line is then
            ' drawn along the bottom edge of each one.
            e.Paint(e.CellBounds, DataGridViewPaintParts.Background Or DataGridViewPaintParts.ContentBackground Or DataGridViewPaintParts.ContentForeground Or DataGridViewPaintParts.ErrorIcon Or DataGridViewPaintParts.Focus Or DataGridViewPaintParts.SelectionBackground)

            Using p As New Pen(Color.Black, 1)

                Dim cellLeft As Integer = e.CellBounds.Left
                Dim cellTop As Integer = e.CellBounds.Bottom - 1
                Dim cellRight As Integer = e.CellBounds.Right

                e.Graphics.DrawLine(p, cellLeft, cellTop, cellRight, cellTop)

            End Using

            ' Setting Handled stops the grid from painting these cells again over the custom
            ' drawing.
            e.Handled = True

            'dibuja el Logo de aceptación en las celdas de tipo CheckBox
        ElseIf sender(e.ColumnIndex, e.RowIndex).GetType() Is GetType(DataGridViewCheckBoxCell) AndAlso sender(e.ColumnIndex, e.RowIndex).ReadOnly Then

            e.PaintBackground(e.ClipBounds, True)

            If e.Value Then

                e.Graphics.DrawImage(My.Resources.ico_check, e.CellBounds.X + CInt(e.CellBounds.Width / 2) - 6, e.CellBounds.Y + CInt(e.CellBounds.Height / 2) - 6, 12, 12)

            End If

            e.Handled = True

        End If

    End Sub

    Private lblLoadingSystemsMessage As Label

    ' Este panel aparece centrado mientras se está cargando el grid de sistemas
    Private pnlLoadingSystems As Panel
    Private Sub pCreateLoadingSystemsPanel()

        ' The label fills the panel and shows either the loading message or the error message.
        ' UseMnemonic is off, so an ampersand in the text shows as typed.
        lblLoadingSystemsMessage = New Label() With {
            .AutoSize = False,
            .Dock = DockStyle.Fill,
            .TextAlign = ContentAlignment.MiddleCenter,
            .UseMnemonic = False,
            .Font = CustomFont.GetInstance(9, FontStyle.Regular),
            .ForeColor = Color.Black,
            .BackColor = Color.White
        }

        ' A fixed 440x120 box. pPositionLoadingSystemsPanel centres it inside the form.
        pnlLoadingSystems = New Panel() With {
            .Size = New Size(440, 120),
            .BackColor = Color.White,
            .BorderStyle = BorderStyle.FixedSingle,
            .Visible = False,
            .TabStop = False,
            .Padding = New Padding(16, 12, 16, 12)
        }

        ' Hidden until a load fails. Clicking it reruns pLoadSystemsAsync.
        _retrySystemsButton = New Button() With {
            .Text = StringResources.Reintentar,
            .Dock = DockStyle.Bottom,
            .Height = 30,
            .Visible = False
        }
        AddHandler _retrySystemsButton.Click, AddressOf pRetrySystems_Click

        ' The Fill label is added before the button. The button then sits lower in z-order and
        ' docks to the bottom first, and the label takes the rest of the space.
        pnlLoadingSystems.Controls.Add(lblLoadingSystemsMessage)
        pnlLoadingSystems.Controls.Add(_retrySystemsButton)

        ' The panel is added straight to the form, so BringToFront can lay it over the other
        ' panels.
        Me.Controls.Add(pnlLoadingSystems)

    End Sub

    ' Centra el panel de carga dentro de la forma; llamar tras crear el panel
    ' y cada vez que el formulario cambia de tamaño
    Private Sub pPositionLoadingSystemsPanel()

        If pnlLoadingSystems Is Nothing Then
			Exit Sub
		End If

		' Integer division centres the panel, and negative positions are clamped to 0. With a
		' client width of 800, the panel's left edge is (800-440)\2 = 180. In a narrower form it
		' stays at 0.
		pnlLoadingSystems.Left = Math.Max(0, (ClientSize.Width - pnlLoadingSystems.Width) \ 2)
        pnlLoadingSystems.Top = Math.Max(0, (ClientSize.Height - pnlLoadingSystems.Height) \ 2)

    End Sub

	' En función del perfil del usuario conectado, intercambia las columnas mostradas en el grid
	' (partner/account)
	Private Sub pUpdatePartnerColumnHeaderByProfile()

        Try

            ' Distributors see two columns bound to the computed partnerDisplay and
            ' accountDisplay. Every other profile sees the parent name under the account header,
            ' and the separate account column is hidden.
            If _userProfile IsNot Nothing AndAlso _userProfile.Equals(UserProfile.distributor.ToString(), StringComparison.OrdinalIgnoreCase) Then

                colUserSystemsPartner.HeaderText = StringResources.eCloudPartner
                colUserSystemsPartner.DataPropertyName = "partnerDisplay"
                colUserSystemsAccount.HeaderText = StringResources.eCloudCuenta
                colUserSystemsAccount.DataPropertyName = "accountDisplay"
                colUserSystemsAccount.Visible = True

			Else

				colUserSystemsPartner.HeaderText = StringResources.eCloudCuenta
				colUserSystemsPartner.DataPropertyName = "parentName"
				colUserSystemsAccount.Visible = False

			End If

		Catch ex As Exception

		End Try

	End Sub

    ' Normaliza un uid tal y como se usa para reconocer partners y cuentas del API
    ' (sin espacios ni comilla inicial)
    Private Shared Function pNormalizePartnerUid(uid As String) As String

        ' Trims the uid and drops one leading apostrophe, then trims again. For example, "  'abc "
        ' becomes "abc", and Nothing gives an empty string.
        If String.IsNullOrEmpty(uid) Then Return String.Empty
        Dim normalizedPartnerUid As String = uid.Trim()
        If normalizedPartnerUid.Length > 0 AndAlso normalizedPartnerUid(0) = "'"c Then
            normalizedPartnerUid = normalizedPartnerUid.Substring(1).Trim()
        End If
        Return normalizedPartnerUid

    End Function

    ' Convierte la lista de partners a un diccionario indexado por uid
    ' (comparación ordinal)
    Private Shared Function pBuildPartnersDictionary(partners As List(Of FireBaseClient.Partner)) As Dictionary(Of String, FireBaseClient.Partner)

        ' Uses ordinal keys. Entries with an empty uid are skipped, and for a duplicate uid the
        ' first partner wins. A Nothing list gives an empty dictionary.
        Dim dictionary As New Dictionary(Of String, FireBaseClient.Partner)(StringComparer.Ordinal)
        If partners Is Nothing Then Return dictionary
        For Each itemPartner In partners
            If Not String.IsNullOrEmpty(itemPartner.uid) AndAlso Not dictionary.ContainsKey(itemPartner.uid) Then
                dictionary(itemPartner.uid) = itemPartner
            End If
        Next
        Return dictionary

    End Function

    ' Enriquece un único sistema del grid con las columnas 'partnerDisplay' y 'accountDisplay'
    ' a partir del diccionario de partners
    Private Shared Sub pApplyManufacturerEnrichmentForOneSystem(sys As UserCoreSystem, partnersByUid As Dictionary(Of String, FireBaseClient.Partner))
        ' Sets the display pair from up to two parent links. A system directly under
        ' manufactureruid, or whose parent is unknown or sits directly under it, shows its parent
        ' as the partner with no account. Otherwise the parent is the account and its own parent
        ' is the partner.
        If sys Is Nothing OrElse partnersByUid Is Nothing Then Exit Sub
        Const manufactureruid As String = "xHD181uC2IkekvzKtFajdKBMNLMG"
        Dim systemAccountUid As String = If(sys.parentUid, String.Empty).Trim()
        Dim systemAccountName As String = If(sys.parentName, String.Empty).Trim()
        If pNormalizePartnerUid(systemAccountUid) = pNormalizePartnerUid(manufactureruid) Then
            sys.partnerDisplay = systemAccountName
            sys.accountDisplay = String.Empty
            Exit Sub
        End If
        Dim accountData As FireBaseClient.Partner = Nothing
        ' This lookup uses the trimmed parent uid as stored on the system, not the normalised
        ' form.
        partnersByUid.TryGetValue(systemAccountUid, accountData)
        If accountData Is Nothing Then
            sys.partnerDisplay = systemAccountName
            sys.accountDisplay = String.Empty
        ElseIf pNormalizePartnerUid(If(accountData.parentUid, String.Empty).Trim()) <> pNormalizePartnerUid(manufactureruid) Then
            Dim partnerUid As String = If(accountData.parentUid, String.Empty).Trim()
            Dim partnerData As FireBaseClient.Partner = Nothing
            partnersByUid.TryGetValue(partnerUid, partnerData)
            sys.partnerDisplay = If(partnerData?.name, String.Empty).Trim()
            sys.accountDisplay = systemAccountName
        Else
            sys.partnerDisplay = systemAccountName
            sys.accountDisplay = String.Empty
        End If
    End Sub

#End Region

#Region "Métodos miembro"

    Private Sub dgvAllSystems_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvAllSystems.CellDoubleClick

        ' Row index -1 is the header, so double-clicking a header does not start a connection.
        If e.RowIndex >= 0 Then

            btnCloudConnect_Click(btnCloudConnect, New EventArgs())

        End If

    End Sub

    Private Sub dgvAllSystems_KeyUp(sender As Object, e As KeyEventArgs) Handles dgvAllSystems.KeyUp

        ' Enter with no modifier connects to the selected system. Focus is returned to the grid
        ' after the connect handler has disabled and re-enabled it.
        If e.KeyCode = Keys.Enter And e.Modifiers = Keys.None Then

            btnCloudConnect_Click(btnCloudConnect, New EventArgs())
            e.Handled = True
            dgvAllSystems.Focus()

        End If

    End Sub

    Private Sub dgvAllSystems_KeyDown(sender As Object, e As KeyEventArgs) Handles dgvAllSystems.KeyDown

        If e.KeyCode = Keys.Enter And e.Modifiers = Keys.None Then

            ' Suppressing the key press stops the grid's default Enter behaviour of moving to the
            ' next row, so the selection stays on the system being connected.
            e.SuppressKeyPress = True

        End If

    End Sub

    Private Sub dgvAllSystems_SelectionChanged(sender As Object, e As EventArgs) Handles dgvAllSystems.SelectionChanged

		If _applyingSystemsView Then Exit Sub

        ' Connecting needs exactly one selected row, the same condition btnCloudConnect_Click
        ' checks.
        If dgvAllSystems.SelectedRows.Count = 1 Then

            btnCloudConnect.Enabled = True

        Else

            btnCloudConnect.Enabled = False

        End If

    End Sub

    Private Sub pDgvDataError(sender As Object, e As DataGridViewDataErrorEventArgs)

        ' Suprimimos el diálogo genérico "unknown data error occured";
        ' el estado defectuoso se evita a nivel de datos y ordenación
        e.ThrowException = False

    End Sub

    ''' <summary>
    ''' A reference object shared between the metadata callback, which stamps it with Interlocked,
    ''' and the quiet-period loop in pStartStreamsAsync, which reads it. It starts at the time of
    ''' creation.
    ''' </summary>
    Private NotInheritable Class SubscriptionActivity

        Friend LastMetadataTicks As Long = Date.UtcNow.Ticks

    End Class

    ''' <summary>
    ''' Grid appearance is set here before the first load. The Async Sub relies on pLoadSystemsAsync
    ''' catching its own failures.
    ''' </summary>
    Private Async Sub frmECloud_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Estos settings solo se pueden cargar desde Codigo
		dgvAllSystems.AutoGenerateColumns = False
        dgvAllSystems.DefaultCellStyle.Font = CustomFont.GetInstance(9, FontStyle.Regular)
        dgvAllSystems.ColumnHeadersDefaultCellStyle.Font = CustomFontBold.GetInstance(9, FontStyle.Bold)
        dgvAllSystems.ColumnHeadersHeight = 35
        dgvAllSystems.EnableHeadersVisualStyles = False
        dgvAllSystems.CellBorderStyle = DataGridViewCellBorderStyle.None
        dgvAllSystems.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
        dgvAllSystems.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgvAllSystems.DefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_BACK
        dgvAllSystems.AlternatingRowsDefaultCellStyle.BackColor = clsNEOcGUI.cBACKCOLOR_DGV_ROW_ALT_BACK

        Await pLoadSystemsAsync()

    End Sub

#End Region

#Region "gestión del panel de selección de sistemas"

    ''' <summary>
    ''' Enlace al grid de sistemas ECloud
    ''' </summary>
    Private _bsUserSystems As BindingSource

    ''' <summary>
    ''' Heartbeat period and offset, and their capped sum. The sum is the interval the store uses to
    ''' judge whether a system is connected.
    ''' </summary>
    Friend coreSystemConnectionHeartBeatPeriod As UShort
    Friend coreSystemConnectionHeartBeatOffset As UShort
    Friend coreSystemConnectionCheckInterval As UShort

    Const cCORE_CONNECTION_CHECKING_PERIOD = 5000

    ''' <summary>
    ''' Connection details of the chosen system. btnCloudConnect_Click sets the name and serial
    ''' number of this group.
    ''' </summary>
    Private _corePort As UShort = 0

    Private _coreAddress As String = String.Empty

    Private _userProfile As String

    Private _cloud As Boolean

#End Region

#Region "liberar memory-leaks"

    Private Async Sub btnBackFromCloudConnectionSystems_Click(sender As Object, e As EventArgs) Handles btnBackFromCloudConnectionSystems.Click

        Await hGui_ECloudBackFromSystemsListAsync()

    End Sub

    Private _coreName As String = String.Empty
    Private _coreSerialNumber As String = String.Empty
    Private _coreServiceName As String = String.Empty
    Private _coreValSession As String = String.Empty

#End Region

#Region "conectar con eCloud"

    ''' <summary>
    ''' The connection runs with the grid, search box and navigation disabled and a wait dialog
    ''' shown. On success, the project, country, location and parent are copied to the main form and
    ''' the form closes. On failure, the cloud link is disabled, the error is shown and the controls
    ''' are enabled again.
    ''' </summary>
    Private Async Sub btnCloudConnect_Click(sender As Object, e As EventArgs) Handles btnCloudConnect.Click

        If dgvAllSystems.SelectedRows.Count = 1 Then

            Dim userSystem As UserCoreSystem = dgvAllSystems.SelectedRows(0).DataBoundItem
            If userSystem IsNot Nothing Then
                ' Older Windows versions and disabled systems are refused before any UI is locked.
                If mdlMain.fbCheckSOVersionLessThanWindows11 Then
                    clsNEOcGUI.foShowOkDialog(StringResources.ErrorConexiónCloudRequiereWindows11, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Return
                End If
                If userSystem.disabled Then
                    clsNEOcGUI.foShowOkDialog(StringResources.eCloudErrorCoreSystemDisabled, STR_APP_NAME, clsFrmDialog.Image.Warning)
                    Return
                End If

                Me.dgvAllSystems.Enabled = False       ' para evitar cambiar la selección mientras se trabaja en el proceso de conexión.
                Me.btnBackFromCloudConnectionSystems.Enabled = False      ' para evitar inciar otro proceso de desconexión mientras se trabaja en el proceso de conexión.
                Me.btnCloudConnect.Enabled = False
                Me.tbxSearch.Enabled = False
                Me.pbxClearFilter.Enabled = False

                Dim msgConnect As String

                If userSystem.name Is Nothing OrElse userSystem.name.Trim = String.Empty Then

                    ' When the system has no usable name, the wait message shows its serial number
                    ' inside angle brackets.
                    msgConnect = "<" & userSystem.serialNumber & ">"

                Else

                    msgConnect = userSystem.name

                End If

                msgConnect = StringResources.eCloudConectandoCon2 & vbCrLf & vbCrLf & msgConnect
                ' Disabling the whole form blocks input until pStartECloud returns.
                Me.Enabled = False
                clsNEOcGUI.pShowWaitDialog(msgConnect, STR_APP_NAME)

                ' The name and serial number are stored before the connection starts, so they are
                ' available once connected.
                _coreName = userSystem.name
                _coreSerialNumber = userSystem.serialNumber

                pInitECloud()

                Dim result As MELDAREL.eCloud.L4ToGrpc.L4ToGrpcClient.TConnectionResult = Await pStartECloud(My.User.Name, cloudCred, dbEvacCloud.SelectedUserUid, userSystem.serialNumber, userSystem.uid, userSystem.coreSoftwareVersion)

                clsNEOcGUI.pHideWaitDialog()

                Me.Enabled = True

                If result = L4ToGrpcClient.TConnectionResult.ConnectionSuccessful Then
                    ' Each empty field is replaced by a placeholder made from StringResources.NA
                    ' in lower case inside angle brackets.
                    If userSystem.projectName = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreProject = "<" & StringResources.NA.ToLower() & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreProject = userSystem.projectName
                    End If
                    If userSystem.country = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreCountry = "<" & StringResources.NA.ToLower() & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreCountry = userSystem.country
                    End If
                    If userSystem.location = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreLocation = "<" & StringResources.NA.ToLower() & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreLocation = userSystem.location
                    End If
                    If userSystem.parentName = String.Empty Then
                        clsNEOcGUI.frmMain.auxCoreParentName = "<" & StringResources.NA.ToLower() & ">"
                    Else
                        clsNEOcGUI.frmMain.auxCoreParentName = userSystem.parentName
                    End If

                    ' Recuerda la sesión ECloud con la que se conectó al core.
                    If dbEvacCloud IsNot Nothing AndAlso Not String.IsNullOrEmpty(dbEvacCloud.SelectedUserUid) Then
                        pRememberLastECloudFirebaseUserUid(dbEvacCloud.SelectedUserUid)
                    End If

                    Me.Close()
                Else
                    pDisableECloud()
                    clsNEOcGUI.foShowOkDialog(fbGetEcloudErrorString(result), STR_APP_NAME, clsFrmDialog.Image.Warning)

                End If

                Me.dgvAllSystems.Enabled = True
                Me.btnBackFromCloudConnectionSystems.Enabled = True
                Me.btnCloudConnect.Enabled = True
                Me.tbxSearch.Enabled = True
                Me.pbxClearFilter.Enabled = True

            End If

            _cloud = True

        End If

    End Sub

#End Region

#Region "uso de la grilla para mostrar los sistemas vinculados"

    ''' <summary>
    ''' Only the newest call may change the UI after an await. Each call takes a new version, tears
    ''' down the previous session, shows the loading panel, builds a source, reads the profile and
    ''' the systems, binds the grid and then starts background streams. Failures show a retry
    ''' button, and cancellation leaves quietly.
    ''' </summary>
    Private Async Function pLoadSystemsAsync() As Task
        Dim loadVersion As Integer = Interlocked.Increment(_loadVersion)
        Await pStopSystemsAsync()
        ' A newer load, an account switch or closing the form may have bumped the version while
        ' the previous session was stopping.
        If loadVersion <> _loadVersion OrElse IsDisposed Then Return
        lblLoadingSystemsMessage.Text = StringResources.eCloudObteniendoListaSistemas
        _retrySystemsButton.Visible = False
        pnlLoadingSystems.Visible = True
        pPositionLoadingSystemsPanel()
        pnlLoadingSystems.BringToFront()
        Dim source As IECloudSystemsSource = Nothing
        Dim systemsReady = False
        Dim loadWatch As Stopwatch = Stopwatch.StartNew()
        Try
            source = Await SystemsSourceFactory.Invoke()
            ' This source was created for a load that is no longer current, so it is stopped here
            ' because nothing else holds it.
            If loadVersion <> _loadVersion OrElse IsDisposed Then
                If source IsNot Nothing Then Await source.StopAsync()
                Return
            End If
            ' Throwing sends control to the general catch, which shows the error message and the
            ' retry button.
            If source Is Nothing OrElse Not source.IsCurrent Then
                Throw New InvalidOperationException("Cloud session unavailable.")
            End If
            _source = source
            _lifetime = CancellationTokenSource.CreateLinkedTokenSource(source.Token)
            ' New queues and dictionaries for every session mean that late callbacks of the
            ' previous source only reach the objects they captured.
            _pending = New ECloudPendingChanges()
            _processedChanges = 0
            _queuePeak = 0
            _lastDiagnosticUtc = Date.UtcNow
            _subscriptionRequests = New ConcurrentDictionary(Of String, Boolean)(StringComparer.Ordinal)
            _heartbeatChanges = New ConcurrentDictionary(Of String, UShort)(StringComparer.Ordinal)
            Dim profile As UserProfile = UserProfile.customer
            Dim account = source.SelectedAccount
            ' The account's profile text is parsed case-insensitively. It is used unless it is
            ' missing, cannot be parsed, or is customer, and in those cases the source is asked.
            ' For example, "Reseller" gives reseller, while "customer" leads to GetProfileAsync.
            If account Is Nothing OrElse Not [Enum].TryParse(account.userProfile, True, profile) OrElse
               profile = UserProfile.customer Then
                profile = Await source.GetProfileAsync()
            End If
            ' The source is checked again after each await, because a stop or reload may have
            ' happened in the meantime.
            If Not pSourceIsCurrent(source) Then Return
            _userProfile = profile.ToString()
            pUpdatePartnerColumnHeaderByProfile()
            Dim systems = Await source.GetSystemsAsync()
            If Not pSourceIsCurrent(source) Then Return
            If systems Is Nothing Then Throw New InvalidOperationException("Cloud systems could not be loaded.")
            ' The sort is set before the systems are inserted, and the empty filter afterwards
            ' makes every loaded system visible, matching the ascending glyph set on the name
            ' column.
            _store.SortBy("name", ListSortDirection.Ascending)
            For Each item In systems
                _store.Upsert(item)
                If item IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.uid) Then
                    ' Each loaded uid is queued for a state subscription, which is used when
                    ' per-system states are needed.
                    _subscriptionRequests(item.uid) = True
                End If
            Next
            _store.ApplyFilter(String.Empty)
            _appliedSearchText = String.Empty
            _searchDirty = False
            ' Defaults of 15 and 1 give a check interval of 16 until pLoadHeartbeatAsync supplies
            ' real values.
            coreSystemConnectionHeartBeatPeriod = 15
            coreSystemConnectionHeartBeatOffset = 1
            coreSystemConnectionCheckInterval = CUShort(Math.Min(65535,
                                                                 CInt(coreSystemConnectionHeartBeatPeriod) +
                                                                 coreSystemConnectionHeartBeatOffset))
            pBindUserProfileLabels(source)
            dgvAllSystems.DataSource = _bsUserSystems
			colUserSystemsName.HeaderCell.SortGlyphDirection = SortOrder.Ascending
            pnlCloudConnectionSystems.Visible = True
            pnlCloudConnectionSystems.Enabled = True
			pnlCloudConnectionSystems.BringToFront()
			' Nothing is selected after binding, so connecting starts out disabled.
			btnCloudConnect.Enabled = False
            dgvAllSystems.ClearSelection()
            pUpdateSystemsCount()
            ' The timers start only once data is bound, because both of them read the store.
            tmrConn.Start()
            tmrDeferDgvRefresh.Start()
            systemsReady = True
            Trace.WriteLine($"[eCloud] metadata rows={_store.Count} visible_ms={loadWatch.ElapsedMilliseconds}")
            ' The queue, the requests and the token are copied to locals, so the background work
            ' keeps this session's objects even after the fields are replaced by a later load.
            Dim activity As New SubscriptionActivity()
            Dim pending As ECloudPendingChanges = _pending
            Dim requests As ConcurrentDictionary(Of String, Boolean) = _subscriptionRequests
            Dim token As CancellationToken = _lifetime.Token
            _backgroundTask = pObserveBackgroundAsync(
                pInitializeSecondarySystemsAsync(source, pending, requests, activity,
                                                _heartbeatChanges, Not pUsesAllStates(profile), token))
        Catch ex As OperationCanceledException
            Return
        Catch ex As Exception
            Trace.WriteLine($"[eCloud] initial load failed: {ex.GetType().Name}")
            If loadVersion = _loadVersion AndAlso Not IsDisposed Then
                lblLoadingSystemsMessage.Text = StringResources.eCloudErrorCargarSistemas
                _retrySystemsButton.Visible = True
            End If
        Finally
            ' Only the current load touches the panel. It stays visible on failure, showing the
            ' error and the retry button.
            If loadVersion = _loadVersion AndAlso Not IsDisposed Then pnlLoadingSystems.Visible = Not systemsReady
        End Try
	End Function

    ''' <summary>
    ''' The 1 ms delay lets pLoadSystemsAsync return first. The resumed code runs on the UI context,
    ''' so the heartbeat, partner and label loaders update controls there, while the streams are
    ''' moved to the thread pool.
    ''' </summary>
    Private Async Function pInitializeSecondarySystemsAsync(source As IECloudSystemsSource, pending As ECloudPendingChanges, requests As ConcurrentDictionary(Of String, Boolean), activity As SubscriptionActivity, heartbeat As ConcurrentDictionary(Of String, UShort), individualStates As Boolean, token As CancellationToken) As Task
        Await Task.Delay(1, token)
        If Not pSourceIsCurrent(source) Then Return
        Await Task.WhenAll(
            Task.Run(Function() pStartStreamsAsync(source, pending, requests, activity, individualStates, token), token),
            pLoadHeartbeatAsync(source, heartbeat),
            pLoadPartnersAsync(source),
            pLoadUserLabelsAsync(source))
	End Function

    Private Async Function pLoadUserLabelsAsync(source As IECloudSystemsSource) As Task
        Try
            ' With a selected account, pBindUserProfileLabels has already filled these labels.
            If source.SelectedAccount IsNot Nothing Then Return
            Dim user = Await source.GetUserAsync()
            If pSourceIsCurrent(source) AndAlso user IsNot Nothing Then
                lblECloudUserName.Text = user.name
                lblECloudUserAccount.Text = user.parentName
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Trace.WriteLine("[eCloud] user labels unavailable: " & ex.GetType().Name)
        End Try
    End Function

    ''' <summary>
    ''' Puts the initial heartbeat values and every later pushed change into the shared dictionary,
    ''' and the refresh tick applies them. Values are parsed as UShort with the invariant culture.
    ''' "20" is accepted, while "70000" or non-numeric text is ignored.
    ''' </summary>
    Private Async Function pLoadHeartbeatAsync(source As IECloudSystemsSource, changes As ConcurrentDictionary(Of String, UShort)) As Task
        Try
            Dim heartbeat = Await source.GetHeartbeatAsync()
            If Not pSourceIsCurrent(source) Then Return
            If heartbeat IsNot Nothing Then
                changes("period") = heartbeat.period
                changes("offset") = heartbeat.offset
            End If
            Await source.SubscribeHeartbeatAsync(
                Sub(key, value, action)
                    Dim changedIntervalPart As UShort
                    If pSourceIsCurrent(source) AndAlso value IsNot Nothing AndAlso
                       UShort.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), changedIntervalPart) Then
                        changes(key) = changedIntervalPart
                    End If
                End Sub)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Trace.WriteLine("[eCloud] heartbeat unavailable: " & ex.GetType().Name)
        End Try
    End Function

    Private Async Function pLoadPartnersAsync(source As IECloudSystemsSource) As Task
        Try
            ' Partners are fetched only for the distributor profile, the only one whose grid shows
            ' computed partner and account columns.
            If String.Equals(_userProfile, UserProfile.distributor.ToString(), StringComparison.OrdinalIgnoreCase) Then
                Dim partners = Await source.GetPartnersAsync()
                If pSourceIsCurrent(source) AndAlso partners IsNot Nothing Then
                    _cachedPartnersByUid = pBuildPartnersDictionary(partners)
                    Dim enrichWatch = Stopwatch.StartNew()
                    For Each sys In _store.AllItems
                        If Not pSourceIsCurrent(source) Then Return
                        pEnrichSystem(sys)
                        ' Enrichment runs in slices of about 8 ms, with a 1 ms yield between them.
                        ' Each slice marks the search dirty, so rows already done show their new
                        ' columns without waiting for the end.
                        If enrichWatch.ElapsedMilliseconds >= 8 Then
                            _searchDirty = True
                            Await Task.Delay(1, source.Token)
                            If Not pSourceIsCurrent(source) Then Return
                            enrichWatch.Restart()
                        End If
                    Next
                    _searchDirty = True
                End If
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Trace.WriteLine($"[eCloud] partners unavailable: {ex.GetType().Name}")
        End Try
    End Function

	''' <summary>
	''' Runs on the thread pool. It subscribes to system metadata, then either uses one all-states
	''' subscription or waits for metadata to settle and subscribes to each system's state. Every
	''' callback ignores events once its source is no longer current.
	''' </summary>
	Private Async Function pStartStreamsAsync(source As IECloudSystemsSource, pending As ECloudPendingChanges, requests As ConcurrentDictionary(Of String, Boolean), activity As SubscriptionActivity, individualStates As Boolean, token As CancellationToken) As Task
		Try
            ' While this is True, metadata events also queue subscribe or unsubscribe requests. It
            ' is read and written with Volatile because callbacks read it on other threads.
            Dim queueStateRequests As Boolean = True
            Dim onSystemChanged As Action(Of String, FireBaseClient.System, Firebase.Database.Streaming.FirebaseEventType) =
				Sub(uid, item, change)
					If Not pSourceIsCurrent(source) OrElse String.IsNullOrEmpty(uid) Then Return
                    ' Each metadata event moves the quiet-period clock forward.
                    Interlocked.Exchange(activity.LastMetadataTicks, Date.UtcNow.Ticks)
                    If change = Firebase.Database.Streaming.FirebaseEventType.Delete Then
                        pending.EnqueueDelete(uid)
                        If Volatile.Read(queueStateRequests) Then requests(uid) = False
                    ElseIf change = Firebase.Database.Streaming.FirebaseEventType.InsertOrUpdate AndAlso item IsNot Nothing Then
                        pending.EnqueueMetadata(item)
                        If Volatile.Read(queueStateRequests) Then requests(uid) = True
                    End If
                End Sub
            Dim metadataReady As Boolean = Await source.SubscribeSystemsAsync(onSystemChanged)
            If Not pSourceIsCurrent(source) Then Return
            If Not metadataReady Then Trace.WriteLine("[eCloud] metadata subscription unavailable")
            If Not individualStates Then
                Dim hasAllStates As Boolean = False
                Try
                    hasAllStates = Await source.SubscribeAllStatesAsync(
                        Sub(uid, key, value, action)
                            If pSourceIsCurrent(source) Then
                                Dim state As FireBaseClient.SystemState = TryCast(value, FireBaseClient.SystemState)
                                If action = Firebase.Database.Streaming.FirebaseEventType.Delete Then
                                    ' A deleted state is queued as an empty last-connection date.
                                    pending.EnqueueState(uid, String.Empty, coreSystemConnectionCheckInterval, Date.UtcNow)
                                    Return
                                End If
                                If state IsNot Nothing Then
                                    pending.EnqueueState(uid, state.lastConnectionDate, coreSystemConnectionCheckInterval, Date.UtcNow)
                                End If
                            End If
                        End Sub)
                Catch ex As OperationCanceledException
                    Return
                Catch ex As Exception
                    Trace.WriteLine($"[eCloud] StateAll unavailable: {ex.GetType().Name}")
                End Try
                If Not pSourceIsCurrent(source) Then Return
                ' With all states streaming, per-system subscriptions are not needed, so queuing
                ' stops, pending requests are dropped and the method ends.
                If hasAllStates Then
                    Volatile.Write(queueStateRequests, False)
                    requests.Clear()
                    Return
                End If
                ' When the all-states subscription fails, it is removed, metadata is subscribed
                ' again, and the code falls through to per-system subscriptions.
                Await source.UnsubscribeAllStatesAsync()
                If Not pSourceIsCurrent(source) Then Return
                Dim metadataRecovered As Boolean = Await source.SubscribeSystemsAsync(onSystemChanged)
                If Not pSourceIsCurrent(source) Then Return
                If Not metadataRecovered Then Trace.WriteLine("[eCloud] metadata recovery unavailable")
                individualStates = True
            End If
            ' Waits in 25 ms steps until no metadata has arrived for 250 ms, or until 2 s have
            ' passed. If events keep arriving every 100 ms, the wait ends at 2 s.
            Dim metadataEnd = Date.UtcNow.Ticks
            Do While Date.UtcNow.Subtract(New Date(Interlocked.Read(activity.LastMetadataTicks), DateTimeKind.Utc)).TotalMilliseconds < 250 AndAlso
                     Date.UtcNow.Subtract(New Date(metadataEnd, DateTimeKind.Utc)).TotalMilliseconds < 2000
                Await Task.Delay(25, token)
            Loop
            Await pRunIndividualSubscriptionsAsync(source, pending, requests, token)
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Trace.WriteLine($"[eCloud] stream initialization failed: {ex.GetType().Name}")
        End Try
	End Function

    ''' <summary>
    ''' Handles up to 25 queued requests per pass, then waits 15 ms if the batch was full or 25 ms
    ''' otherwise. It runs until the source is no longer current or the token is cancelled. The
    ''' local set records which uids have a live subscription, so duplicate subscribes and unneeded
    ''' unsubscribes are skipped.
    ''' </summary>
    Private Async Function pRunIndividualSubscriptionsAsync(source As IECloudSystemsSource, pending As ECloudPendingChanges, requests As ConcurrentDictionary(Of String, Boolean), token As CancellationToken) As Task
        Dim registered As New HashSet(Of String)(StringComparer.Ordinal)
        Do While pSourceIsCurrent(source) AndAlso Not token.IsCancellationRequested
            Dim processed = 0
            ' Keys gives a snapshot, and each entry is removed before it is handled. A request
            ' added again meanwhile is picked up in a later pass.
            For Each uid In requests.Keys
                token.ThrowIfCancellationRequested()
                Dim enabled As Boolean
                If Not requests.TryRemove(uid, enabled) Then Continue For
                If enabled AndAlso Not registered.Contains(uid) Then
                    Dim subscribed As Boolean = Await source.SubscribeStateAsync(uid,
                        Sub(systemUid, key, value, action)
                            ' Only the lastConnectionDate key is queued, and a deleted value
                            ' counts as an empty date.
                            If pSourceIsCurrent(source) AndAlso key = "lastConnectionDate" Then
                                If action = Firebase.Database.Streaming.FirebaseEventType.Delete Then
                                    pending.EnqueueState(systemUid, String.Empty, coreSystemConnectionCheckInterval, Date.UtcNow)
                                Else
                                    pending.EnqueueState(systemUid, pStateDate(value), coreSystemConnectionCheckInterval, Date.UtcNow)
                                End If
                            End If
                        End Sub)
                    If Not pSourceIsCurrent(source) Then Return
                    If subscribed Then registered.Add(uid)
                ElseIf Not enabled AndAlso registered.Remove(uid) Then
                    Await source.UnsubscribeStateAsync(uid)
                End If
                processed += 1
                If processed = 25 Then Exit For
            Next
            Await Task.Delay(If(processed = 25, 15, 25), token)
        Loop
    End Function

	''' <summary>
	''' Wraps fire-and-forget work so that cancellation is ignored, any other failure is only
	''' traced, and no exception goes unobserved.
	''' </summary>
	Private Async Function pObserveBackgroundAsync(work As Task) As Task
        Try
            Await work
        Catch ex As OperationCanceledException
        Catch ex As Exception
            Trace.WriteLine("[eCloud] background operation failed: " & ex.GetType().Name)
        End Try
    End Function

#End Region

#Region "lista al SDK eCloud"

    Private Async Sub tmrSearchDebounce_Tick(sender As Object, e As EventArgs) Handles tmrSearchDebounce.Tick

        ' Stopping the timer makes it fire once per pause in typing.
        tmrSearchDebounce.Stop()
        _debouncing = False
        ' If a pass is already running, the call below returns at once. The dirty flag, together
        ' with the version bumped on the keystroke, makes the refresh tick run a new pass after
        ' that one is discarded.
        _searchDirty = True
        Await pObserveBackgroundAsync(pApplySearchFilterAsync())

    End Sub

    ''' <summary>
    ''' Runs one pass at a time. It captures the text, version, revision and a snapshot on the UI
    ''' thread, filters the snapshot on the thread pool, and applies the result only if none of
    ''' those changed. It keeps the selected system, the scroll position and the column across the
    ''' refresh.
    ''' </summary>
    Private Async Function pApplySearchFilterAsync() As Task
        Dim source As IECloudSystemsSource = _source
        If Not pSourceIsCurrent(source) OrElse _searchRunning Then Return
        If _searchCancellation IsNot Nothing Then
            _searchCancellation.Cancel()
            _searchCancellation.Dispose()
        End If
        ' Linked to the source's token, so stopping the session also cancels the filter.
        _searchCancellation = CancellationTokenSource.CreateLinkedTokenSource(source.Token)
        Dim cancellation As CancellationTokenSource = _searchCancellation
        Dim token As CancellationToken = cancellation.Token
        Dim version As Integer = _searchVersion
        Dim searchText As String = tbxSearch.Text.Trim()
        _store.SetSearchText(searchText)
        Dim revision As Long = _store.SearchRevision
        Dim searchSnapshot As IReadOnlyList(Of ECloudSystemSearchEntry) = _store.CreateSearchSnapshot()
        Dim searchWatch As Stopwatch = Stopwatch.StartNew()
        _searchRunning = True
        _searchDirty = False
        Try
            Dim visibleIds As List(Of String) = Await Task.Run(Function() ECloudSystemsStore.Filter(searchSnapshot, searchText, token), token)
            ' A stale result is counted and dropped. While the session is live, the search is
            ' marked dirty so the refresh tick runs it again.
            If Not pSourceIsCurrent(source) OrElse token.IsCancellationRequested OrElse version <> _searchVersion OrElse revision <> _store.SearchRevision Then
                _discardedSearches += 1
                If pSourceIsCurrent(source) Then _searchDirty = True
                Return
            End If
            Dim selectedUid As String = Nothing
            Dim selectedItem = TryCast(dgvAllSystems.CurrentRow?.DataBoundItem, UserCoreSystem)
            If selectedItem IsNot Nothing AndAlso dgvAllSystems.SelectedRows.Count > 0 Then selectedUid = selectedItem.uid
            Dim firstDisplayIndex = dgvAllSystems.FirstDisplayedScrollingRowIndex
            ' When there is no current cell, the name column is used to restore the selection.
            Dim columnIndex = If(dgvAllSystems.CurrentCell?.ColumnIndex, colUserSystemsName.Index)
            _applyingSystemsView = True
            Try
                ' The rows are rebuilt only when the store reports a change. The selected row is
                ' then found again by uid, not by position.
                If _store.ApplyFilterResult(visibleIds) Then
                    _structuralRefreshes += 1
                    dgvAllSystems.ClearSelection()
                    Dim selectedIndex = -1
                    If selectedUid IsNot Nothing Then
                        For i = 0 To _store.VisibleItems.Count - 1
                            If _store.VisibleItems(i).uid = selectedUid Then
                                selectedIndex = i
                                Exit For
                            End If
                        Next
                    End If
                    If selectedIndex >= 0 Then
                        dgvAllSystems.CurrentCell = dgvAllSystems.Rows(selectedIndex).Cells(columnIndex)
                        dgvAllSystems.Rows(selectedIndex).Selected = True
                    Else
                        dgvAllSystems.CurrentCell = Nothing
                    End If
                    If firstDisplayIndex >= 0 AndAlso dgvAllSystems.Rows.Count > 0 Then
                        ' The old scroll position is clamped to the new row count. For example, 40
                        ' becomes 9 when only 10 rows remain.
                        dgvAllSystems.FirstDisplayedScrollingRowIndex = Math.Min(firstDisplayIndex, dgvAllSystems.Rows.Count - 1)
                    End If
                    btnCloudConnect.Enabled = selectedIndex >= 0
                End If
                _appliedSearchText = searchText
                pUpdateSystemsCount()
            Finally
                _applyingSystemsView = False
            End Try
            Trace.WriteLine($"[eCloud] filter_ms={searchWatch.ElapsedMilliseconds} visible={visibleIds.Count} structural={_structuralRefreshes} discarded={_discardedSearches}")
        Catch ex As OperationCanceledException
            If pSourceIsCurrent(source) Then _searchDirty = True
        Finally
            ' The running flag is cleared only if no stop or later pass has replaced the
            ' cancellation source. Otherwise a newer pass's flag would be reset.
            If ReferenceEquals(_searchCancellation, cancellation) Then _searchRunning = False
        End Try
    End Function

    Private Async Sub pbxClearFilter_Click(sender As Object, e As EventArgs) Handles pbxClearFilter.Click

        ' The text is cleared without starting the debounce. The filter runs at once with a new
        ' version, so any running pass is cancelled and discarded.
        _suppressSearchDebounce = True
        Try
            tmrSearchDebounce.Stop()
            _debouncing = False
            tbxSearch.Text = String.Empty
            _searchVersion += 1
            If _searchCancellation IsNot Nothing Then _searchCancellation.Cancel()
            _searchDirty = True
            Await pObserveBackgroundAsync(pApplySearchFilterAsync())
        Finally
            _suppressSearchDebounce = False
        End Try

    End Sub

    Private Async Sub pRetrySystems_Click(sender As Object, e As EventArgs)

        Await pLoadSystemsAsync()

    End Sub

#End Region

    Friend Async Function pHideSystemsPanelForAccountSwitchAsync() As Task

        ' Bumping the version makes any load still running abandon its work before the session is
        ' stopped.
        Interlocked.Increment(_loadVersion)
        Await pStopSystemsAsync()

    End Function

    ''' <summary>
    ''' The fields are cleared first, so pSourceIsCurrent fails at once for every callback and
    ''' pending await. Then the lifetime and the search are cancelled, the timers stopped, the grid
    ''' unbound before the store is emptied, and the search text cleared without a debounce. The old
    ''' source is stopped last, and the lifetime is disposed afterwards.
    ''' </summary>
    Private Async Function pStopSystemsAsync() As Task

        Dim source As IECloudSystemsSource = _source
        _source = Nothing
        Dim lifetime As CancellationTokenSource = _lifetime
        _lifetime = Nothing
        If lifetime IsNot Nothing Then lifetime.Cancel()
        If _searchCancellation IsNot Nothing Then _searchCancellation.Cancel()
        _searchCancellation = Nothing
        _searchRunning = False
        _searchVersion += 1
        _debouncing = False
        _searchDirty = False
        tmrConn.Stop()
        If tmrSearchDebounce IsNot Nothing Then tmrSearchDebounce.Stop()
        If tmrDeferDgvRefresh IsNot Nothing Then tmrDeferDgvRefresh.Stop()
        dgvAllSystems.DataSource = Nothing
        _store.Clear()
        _cachedPartnersByUid = Nothing
        pnlCloudConnectionSystems.Visible = False
        btnCloudConnect.Enabled = False
        _suppressSearchDebounce = True
        tbxSearch.Text = String.Empty
        _suppressSearchDebounce = False

        Try
            If source IsNot Nothing Then Await source.StopAsync()
        Catch ex As Exception
            Trace.WriteLine($"[eCloud] stream teardown failed: {ex.GetType().Name}")
        Finally
            If lifetime IsNot Nothing Then lifetime.Dispose()
        End Try

    End Function

End Class

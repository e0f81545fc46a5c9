' Keeps a uid-keyed set of cloud systems, each held as a UserCoreSystem row, and feeds a filtered,
' sorted projection of them to an ECloudSystemsBindingList. Upsert, Remove, UpdateDisplays,
' ApplyState and RecalculateConnections change the rows; changes that can affect search text or
' order mark the order dirty and advance a revision counter. EnsureOrder rebuilds the sorted uid
' list lazily, when AllItems or CreateSearchSnapshot is read. Filtering runs in three steps:
' CreateSearchSnapshot captures uid/text pairs, the shared Filter scans them with a cancellation
' token, and ApplyFilterResult maps the uids back and replaces the visible rows only when the
' projection differs. Connection state that arrives before its system is parked until Upsert adds
' that uid.
Imports System.ComponentModel

Friend NotInheritable Class ECloudSystemsStore
    ''' <summary>
    ''' Ordinal comparison, so uids that differ only in case are separate entries.
    ''' </summary>
    Private ReadOnly _byUid As New Dictionary(Of String, UserCoreSystem)(StringComparer.Ordinal)
    ''' <summary>
    ''' Latest state per uid not yet present in _byUid; Upsert consumes and discards the entry when
    ''' it adds that uid.
    ''' </summary>
    Private ReadOnly _pendingStates As New Dictionary(Of String, ECloudStateSnapshot)(StringComparer.Ordinal)
    ''' <summary>
    ''' Parsed UTC last-connection time per uid, present only when the last applied state held a
    ''' parseable time; used for lastconnectiondate sorting and by RecalculateConnections.
    ''' </summary>
    Private ReadOnly _lastConnectionUtc As New Dictionary(Of String, Date)(StringComparer.Ordinal)
    ''' <summary>
    ''' Uids removed and not re-added since; ApplyState will not park pending state for them.
    ''' </summary>
    Private ReadOnly _removedUids As New HashSet(Of String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Sorted uid order, valid only while _orderDirty is False.
    ''' </summary>
    Private ReadOnly _masterUids As New List(Of String)
    Private ReadOnly _visible As New ECloudSystemsBindingList()
    Private _filter As String = String.Empty
    ''' <summary>
    ''' Always one of the lowercase names accepted by NormalizeSort.
    ''' </summary>
    Private _sortProperty As String = "name"
    Private _sortDirection As ListSortDirection = ListSortDirection.Ascending
    ''' <summary>
    ''' Advanced by AdvanceRevision whenever a change may alter search text or order.
    ''' </summary>
    Private _searchRevision As Long
    ''' <summary>
    ''' Starts True so the first read builds the order.
    ''' </summary>
    Private _orderDirty As Boolean = True

    Public Event SortChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Wires sort requests from the bound list to SortBy and sets the list's initial sort state to
    ''' match the default name/ascending fields.
    ''' </summary>
    Public Sub New()
        AddHandler _visible.SortRequested, AddressOf OnVisibleSortRequested
        _visible.SetSortState(TypeDescriptor.GetProperties(GetType(UserCoreSystem)).Find("name", True), ListSortDirection.Ascending)
    End Sub

    Public ReadOnly Property VisibleItems As ECloudSystemsBindingList
        Get
            Return _visible
        End Get
    End Property

    ''' <summary>
    ''' Counts every stored system, not just the rows currently visible.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return _byUid.Count
        End Get
    End Property

    Public ReadOnly Property SearchRevision As Long
        Get
            Return _searchRevision
        End Get
    End Property

    Public ReadOnly Property CurrentFilter As String
        Get
            Return _filter
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh array in the current sort order, rebuilding the order first if it is dirty.
    ''' </summary>
    Public ReadOnly Property AllItems As IEnumerable(Of UserCoreSystem)
        Get
            EnsureOrder()
            Return _masterUids.Where(Function(uid) _byUid.ContainsKey(uid)).
                   Select(Function(uid) _byUid(uid)).ToArray()
        End Get
    End Property

    ''' <summary>
    ''' A null or empty uid returns False without touching the dictionary.
    ''' </summary>
    Public Function TryGet(uid As String, ByRef item As UserCoreSystem) As Boolean
        Return Not String.IsNullOrEmpty(uid) AndAlso _byUid.TryGetValue(uid, item)
    End Function

    ''' <summary>
    ''' Returns True only when a new system is added; an update that changes the row still returns
    ''' False. A new row gets a cloned copy of source, enabled as the inverse of disabled, and stays
    ''' disconnected with no date until state is applied.
    ''' </summary>
    Public Function Upsert(source As FireBaseClient.System) As Boolean
        If source Is Nothing OrElse String.IsNullOrEmpty(source.uid) Then Return False

        Dim item As UserCoreSystem = Nothing
        Dim added = Not _byUid.TryGetValue(source.uid, item)
        If added Then
            item = New UserCoreSystem(CloneSystem(source)) With {
                .enabled = Not source.disabled,
                .connected = False,
                .lastConnectionDate = String.Empty
            }
            _byUid.Add(source.uid, item)
            ' Re-adding clears the removed mark so later state for this uid can be parked again.
            _removedUids.Remove(source.uid)

            Dim snapshot As ECloudStateSnapshot = Nothing
            If _pendingStates.TryGetValue(source.uid, snapshot) Then
                ApplyStateSnapshot(item, snapshot)
                _pendingStates.Remove(source.uid)
            End If

            _orderDirty = True
            AdvanceRevision()
        Else
            ' Identical metadata means no notification and no revision change.
            If MetadataEquals(source, item) Then Return False

            ' Old values are captured so the code can decide afterwards whether searching or
            ' ordering is affected.
            Dim oldSearchText = SearchText(item)
            Dim oldSortKey = SortKey(item)
            Dim oldSerialNumber = item.serialNumber

            CopyMetadata(source, item)
            ' The row is notified for any metadata change, even when search text and sort key stay
            ' the same.
            _visible.NotifyItemChanged(item.uid)

            ' Fields outside both the search text and the sort key (for example comments) change
            ' the row without advancing the revision.
            If oldSearchText = SearchText(item) AndAlso
               oldSortKey = SortKey(item) Then
                Return False
            End If

            ' Order becomes dirty when the sort key or the serial-number tie-breaker changed; a
            ' change that only alters search text keeps the order but still advances the revision.
            _orderDirty = _orderDirty OrElse
                          oldSortKey <> SortKey(item) OrElse
                          oldSerialNumber <> item.serialNumber
            AdvanceRevision()
        End If

        Return added
    End Function

    ''' <summary>
    ''' Marks the uid as removed even when it was unknown, so state arriving later is ignored. The
    ''' visible list is not changed here; the row stays until a filter result is applied.
    ''' </summary>
    Public Function Remove(uid As String) As Boolean
        If String.IsNullOrEmpty(uid) Then Return False

        Dim removed = _byUid.Remove(uid)
        _pendingStates.Remove(uid)
        _lastConnectionUtc.Remove(uid)
        _removedUids.Add(uid)
        _masterUids.Remove(uid)

        If removed Then
            _orderDirty = True
            AdvanceRevision()
        End If

        Return removed
    End Function

    ''' <summary>
    ''' Resets data and filter but keeps the sort settings; the order can be marked clean because
    ''' the master list is empty.
    ''' </summary>
    Public Sub Clear()
        _byUid.Clear()
        _pendingStates.Clear()
        _lastConnectionUtc.Clear()
        _removedUids.Clear()
        _masterUids.Clear()
        _filter = String.Empty
        _orderDirty = False
        AdvanceRevision()
        _visible.ReplaceAll(Enumerable.Empty(Of UserCoreSystem)())
    End Sub

    ''' <summary>
    ''' Returns False for an unknown uid or when both strings are ordinally equal. Both display
    ''' values are part of the search text, so any change advances the revision.
    ''' </summary>
    Public Function UpdateDisplays(uid As String, partnerDisplay As String, accountDisplay As String) As Boolean
        Dim item As UserCoreSystem = Nothing
        If Not _byUid.TryGetValue(uid, item) Then Return False
        If String.Equals(item.partnerDisplay, partnerDisplay, StringComparison.Ordinal) AndAlso
           String.Equals(item.accountDisplay, accountDisplay, StringComparison.Ordinal) Then
            Return False
        End If

        item.partnerDisplay = partnerDisplay
        item.accountDisplay = accountDisplay
        _visible.NotifyItemChanged(uid)
        _orderDirty = _orderDirty OrElse
                      _sortProperty = "partnerdisplay" OrElse
                      _sortProperty = "accountdisplay"
        AdvanceRevision()
        Return True
    End Function

    ''' <summary>
    ''' For an unknown, non-removed uid, the snapshot is parked, replacing any earlier one, and the
    ''' call returns False. The revision advances only when sorting by connected or
    ''' lastconnectiondate, since neither field is part of the search text.
    ''' </summary>
    Public Function ApplyState(uid As String,
                               lastConnectionDate As String,
                               intervalMinutes As UInt16,
                               nowUtc As Date) As Boolean
        If String.IsNullOrEmpty(uid) Then Return False

        Dim snapshot As New ECloudStateSnapshot(uid, lastConnectionDate, intervalMinutes, nowUtc)
        Dim item As UserCoreSystem = Nothing
        If Not _byUid.TryGetValue(uid, item) Then
            If Not _removedUids.Contains(uid) Then
                _pendingStates(uid) = snapshot
            End If

            Return False
        End If

        Dim changed = ApplyStateSnapshot(item, snapshot)
        If changed Then
            _visible.NotifyItemChanged(uid)
        End If

        If changed AndAlso
                (_sortProperty = "connected" OrElse
                 _sortProperty = "lastconnectiondate") Then
            _orderDirty = True
            AdvanceRevision()
        End If

        Return changed
    End Function

    ''' <summary>
    ''' Re-evaluates connected against the interval. Example: last connection at 10:00 UTC, interval
    ''' 15, now 10:14 gives 14 &lt; 15, so connected; at 10:15, 15 is not &lt; 15, so disconnected.
    ''' Rows without a cached time fall back to parsing their stored string. Returns how many rows
    ''' flipped.
    ''' </summary>
    Public Function RecalculateConnections(intervalMinutes As UInt16, nowUtc As Date) As Integer
        Dim changed = 0
        For Each item As UserCoreSystem In _byUid.Values
            Dim lastConnectionUtc As Date
            Dim connected As Boolean
            If _lastConnectionUtc.TryGetValue(item.uid, lastConnectionUtc) Then
                connected = DateDiff(DateInterval.Minute, lastConnectionUtc, nowUtc.ToUniversalTime()) < intervalMinutes
            Else
                connected = IsConnected(item.lastConnectionDate, intervalMinutes, nowUtc, lastConnectionUtc)
            End If

            If item.connected <> connected Then
                item.connected = connected
                _visible.NotifyItemChanged(item.uid)
                If _sortProperty = "connected" Then
                    _orderDirty = True
                End If
                changed += 1
            End If
        Next

        ' Only the connected sort depends on these flags, so other sorts leave the revision
        ' unchanged.
        If changed > 0 AndAlso _sortProperty = "connected" Then
            AdvanceRevision()
        End If

        Return changed
    End Function

    ''' <summary>
    ''' Captures uid and search text in current sort order as standalone entries, so Filter results
    ''' come out sorted and can be computed apart from the store.
    ''' </summary>
    Public Function CreateSearchSnapshot() As IReadOnlyList(Of ECloudSystemSearchEntry)
        EnsureOrder()
        Return _masterUids.Where(Function(uid) _byUid.ContainsKey(uid)).
               Select(Function(uid) New ECloudSystemSearchEntry(uid, SearchText(_byUid(uid)))).
               ToArray()
    End Function

    ''' <summary>
    ''' A blank or null query matches every entry. Matching is a case-insensitive ordinal substring
    ''' test on the NUL-joined text, so a query cannot span two fields: a name ending in "a"
    ''' followed by a parent starting with "b" does not match "ab".
    ''' </summary>
    Public Shared Function Filter(snapshot As IEnumerable(Of ECloudSystemSearchEntry),
                                  query As String,
                                  cancellationToken As Threading.CancellationToken) As List(Of String)
        Dim value = If(query, String.Empty).Trim()
        Dim result As New List(Of String)

        For Each entry In snapshot
            ' Checked per entry so a long scan can stop early with an OperationCanceledException.
            cancellationToken.ThrowIfCancellationRequested()
            If value.Length = 0 OrElse entry.SearchText.IndexOf(value, StringComparison.OrdinalIgnoreCase) >= 0 Then
                result.Add(entry.Uid)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Only stores the trimmed query and refreshes nothing. The returned revision can be compared
    ''' with SearchRevision later to tell whether the data changed meanwhile.
    ''' </summary>
    Public Function SetSearchText(query As String) As Long
        _filter = If(query, String.Empty).Trim()
        Return _searchRevision
    End Function

    ''' <summary>
    ''' Uids that no longer exist are dropped. The visible list is replaced only when the resulting
    ''' rows differ in count, position or reference.
    ''' </summary>
    Public Function ApplyFilterResult(uids As IEnumerable(Of String)) As Boolean
        Dim items = uids.Select(Function(uid) If(_byUid.ContainsKey(uid), _byUid(uid), Nothing)).
                                    Where(Function(item) item IsNot Nothing).
                                    ToList()
        If SameProjection(items) Then Return False

        _visible.ReplaceAll(items)
        Return True
    End Function

    ''' <summary>
    ''' Synchronous path: snapshot, filter and apply in one call, with no cancellation.
    ''' </summary>
    Public Function ApplyFilter(query As String) As Boolean
        SetSearchText(query)
        Return ApplyFilterResult(Filter(CreateSearchSnapshot(), _filter, Threading.CancellationToken.None))
    End Function

    ''' <summary>
    ''' Returns False when the normalized property and direction are unchanged, so no event is
    ''' raised. Rows are not reordered here; the new order takes effect on the next snapshot and
    ''' filter apply.
    ''' </summary>
    Public Function SortBy(propertyName As String, direction As ListSortDirection) As Boolean
        Dim normalized = NormalizeSort(propertyName)
        If normalized = _sortProperty AndAlso _
           direction = _sortDirection Then Return False

        _sortProperty = normalized
        _sortDirection = direction
        _visible.SetSortState(TypeDescriptor.GetProperties(GetType(UserCoreSystem)).Find(propertyName, True), direction)
        _orderDirty = True
        AdvanceRevision()
        RaiseEvent SortChanged(Me, EventArgs.Empty)
        Return True
    End Function

    ''' <summary>
    ''' Compares row references position by position, so a reordering alone counts as a different
    ''' projection.
    ''' </summary>
    Private Function SameProjection(items As IList(Of UserCoreSystem)) As Boolean
        If items.Count <> _visible.Count Then Return False
        For i = 0 To items.Count - 1
            If Not ReferenceEquals(items(i), _visible(i)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds from all keys only when dirty, so repeated reads between changes cost nothing.
    ''' </summary>
    Private Sub EnsureOrder()
        If Not _orderDirty Then Return

        _masterUids.Clear()
        _masterUids.AddRange(_byUid.Keys)
        _masterUids.Sort(AddressOf CompareUids)
        _orderDirty = False
    End Sub

    ''' <summary>
    ''' Chains the chosen field, then serial number (culture-aware, null as empty), then ordinal
    ''' uid. Uids are unique, so the order is total. Descending negates the whole result,
    ''' tie-breakers included: equal names with serials "A1" and "B2" list A1 first ascending and B2
    ''' first descending.
    ''' </summary>
    Private Function CompareUids(leftUid As String, rightUid As String) As Integer
        Dim left = _byUid(leftUid)
        Dim right = _byUid(rightUid)

        Dim result = CompareField(left, right)
        If result = 0 Then result = StringComparer.CurrentCulture.Compare(If(left.serialNumber, String.Empty),
                                                                         If(right.serialNumber, String.Empty))
        If result = 0 Then result = StringComparer.Ordinal.Compare(left.uid, right.uid)
        Return If(_sortDirection = ListSortDirection.Descending, -result, result)
    End Function

    ''' <summary>
    ''' String form of the sort field. Upsert uses it to detect order changes, and CompareField uses
    ''' it for string properties. Booleans map to "1" and "0".
    ''' </summary>
    Private Function SortKey(item As UserCoreSystem) As String
        Select Case _sortProperty
            Case "uid" : Return If(item.uid, String.Empty)
            Case "parentname" : Return If(item.parentName, String.Empty)
            Case "accountdisplay" : Return If(item.accountDisplay, String.Empty)
            Case "projectname" : Return If(item.projectName, String.Empty)
            Case "country" : Return If(item.country, String.Empty)
            Case "location" : Return If(item.location, String.Empty)
            Case "serialnumber" : Return If(item.serialNumber, String.Empty)
            Case "coresoftwareversiondisplay" : Return item.CoreSoftwareVersionDisplay
            Case "lastconnectiondate" : Return If(item.lastConnectionDate, String.Empty)
            Case "partnerdisplay" : Return If(item.partnerDisplay, String.Empty)
            Case "connected" : Return If(item.connected, "1", "0")
            Case "enabled" : Return If(item.enabled, "1", "0")
            Case "expired" : Return If(item.expired, "1", "0")
            Case Else : Return If(item.name, String.Empty)
        End Select
    End Function

    Private Function CompareField(left As UserCoreSystem, right As UserCoreSystem) As Integer
        Select Case _sortProperty
            ' Boolean CompareTo puts False before True, so ascending lists disconnected rows
            ' first.
            Case "connected" : Return left.connected.CompareTo(right.connected)
            Case "enabled" : Return left.enabled.CompareTo(right.enabled)
            Case "expired" : Return left.expired.CompareTo(right.expired)
            Case "lastconnectiondate"
                ' Compares the cached UTC times. A missing time stays Date.MinValue and sorts first.
                Dim leftUtc As Date
                Dim rightUtc As Date
                _lastConnectionUtc.TryGetValue(left.uid, leftUtc)
                _lastConnectionUtc.TryGetValue(right.uid, rightUtc)
                Return leftUtc.CompareTo(rightUtc)
            Case Else : Return StringComparer.CurrentCulture.Compare(SortKey(left), SortKey(right))
        End Select
    End Function

    ''' <summary>
    ''' Matching ignores case; null or any unlisted name falls back to "name".
    ''' </summary>
    Private Shared Function NormalizeSort(value As String) As String
        Select Case If(value, String.Empty).ToLowerInvariant()
            Case "uid", "parentname", "accountdisplay", "partnerdisplay", "name", "projectname",
                 "country", "location", "serialnumber", "coresoftwareversiondisplay",
                 "lastconnectiondate", "connected", "enabled", "expired"
                Return value.ToLowerInvariant()
            Case Else
                Return "name"
        End Select
    End Function

    ''' <summary>
    ''' Null fields become empty and the fields are joined with a NUL separator, which keeps a
    ''' substring match inside a single field.
    ''' </summary>
    Private Shared Function SearchText(item As UserCoreSystem) As String
        Return String.Join(vbNullChar,
                           {item.serialNumber,
                            item.CoreSoftwareVersionDisplay,
                            item.name,
                            item.parentName,
                            item.projectName,
                            item.country,
                            item.location,
                            item.partnerDisplay,
                            item.accountDisplay}.Select(Function(value) If(value, String.Empty)))
    End Function

    ''' <summary>
    ''' The userGroups list is copied into a new list, null becoming empty, so the stored row never
    ''' shares that list with the source.
    ''' </summary>
    Friend Shared Function CloneSystem(source As FireBaseClient.System) As FireBaseClient.System
        Return New FireBaseClient.System(source.serialNumber, source.parentUid, source.parentName, source.name,
                                         source.uid, source.disabled, source.model,
                                         New List(Of String)(If(source.userGroups, New List(Of String))),
                                         source.coreSoftwareId, source.coreSoftwareVersion,
                                         source.projectName, source.country, source.location,
                                         source.comments, source.expirationDate, source.expired,
                                         source.accountName)
    End Function

    ''' <summary>
    ''' Cloning first gives the target its own group list. Uid, connection state and display strings
    ''' are not touched.
    ''' </summary>
    Private Shared Sub CopyMetadata(source As FireBaseClient.System, target As UserCoreSystem)
        Dim clone = CloneSystem(source)
        target.serialNumber = clone.serialNumber
        target.parentUid = clone.parentUid
        target.parentName = clone.parentName
        target.name = clone.name
        target.disabled = clone.disabled
        target.enabled = Not clone.disabled
        target.model = clone.model
        target.coreSoftwareId = clone.coreSoftwareId
        target.coreSoftwareVersion = clone.coreSoftwareVersion
        target.userGroups = clone.userGroups
        target.projectName = clone.projectName
        target.country = clone.country
        target.location = clone.location
        target.comments = clone.comments
        target.expirationDate = clone.expirationDate
        target.expired = clone.expired
        target.accountName = clone.accountName
    End Sub

    ''' <summary>
    ''' The stored date string is the parsed UTC time formatted with ToString, not the raw input, so
    ''' inputs that differ only in format compare as equal. An unparseable value yields an empty
    ''' string, not connected, and no cached time. The cache is updated whether or not anything
    ''' changed.
    ''' </summary>
    Private Function ApplyStateSnapshot(item As UserCoreSystem, snapshot As ECloudStateSnapshot) As Boolean
        Dim lastConnectionUtc As Date
        Dim connected = IsConnected(snapshot.LastConnectionDate, snapshot.IntervalMinutes,
                                    snapshot.NowUtc, lastConnectionUtc)
        Dim lastConnectionDate = If(lastConnectionUtc = Date.MinValue, String.Empty, lastConnectionUtc.ToString())
        Dim changed = item.lastConnectionDate <> lastConnectionDate OrElse
                      item.connected <> connected

        item.lastConnectionDate = lastConnectionDate
        item.connected = connected
        If lastConnectionUtc = Date.MinValue Then
            _lastConnectionUtc.Remove(item.uid)
        Else
            _lastConnectionUtc(item.uid) = lastConnectionUtc
        End If
        Return changed
    End Function

    ''' <summary>
    ''' Tries the invariant culture, treated as UTC, first, then the current culture, treated as
    ''' local; either result ends up in UTC. On failure, parsed stays Date.MinValue and the result
    ''' is False.
    ''' </summary>
    Private Shared Function IsConnected(value As String,
                                        intervalMinutes As UInt16,
                                        nowUtc As Date,
                                        ByRef parsed As Date) As Boolean
        parsed = Date.MinValue

        If Not Date.TryParse(value, Globalization.CultureInfo.InvariantCulture,
                             Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal,
                             parsed) AndAlso
           Not Date.TryParse(value, Globalization.CultureInfo.CurrentCulture,
                             Globalization.DateTimeStyles.AssumeLocal,
                             parsed) Then
            Return False
        End If

        parsed = parsed.ToUniversalTime()
        Return DateDiff(DateInterval.Minute, parsed, nowUtc.ToUniversalTime()) < intervalMinutes
    End Function

    Private Sub AdvanceRevision()
        _searchRevision += 1L
    End Sub

    ''' <summary>
    ''' VB string equality treats Nothing and an empty string as equal. Group lists must match in
    ''' order, with null treated as empty. Uid is not compared because the caller matched on it.
    ''' </summary>
    Private Shared Function MetadataEquals(source As FireBaseClient.System, item As UserCoreSystem) As Boolean
        Dim sourceGroups = If(source.userGroups, New List(Of String))
        Dim itemGroups = If(item.userGroups, New List(Of String))

        Return source.serialNumber = item.serialNumber AndAlso
               source.parentUid = item.parentUid AndAlso
               source.parentName = item.parentName AndAlso
               source.name = item.name AndAlso
               source.disabled = item.disabled AndAlso
               source.model = item.model AndAlso
               source.coreSoftwareId = item.coreSoftwareId AndAlso
               source.coreSoftwareVersion = item.coreSoftwareVersion AndAlso
               source.projectName = item.projectName AndAlso
               source.country = item.country AndAlso
               source.location = item.location AndAlso
               source.comments = item.comments AndAlso
               source.expirationDate = item.expirationDate AndAlso
               source.expired = item.expired AndAlso
               source.accountName = item.accountName AndAlso
               sourceGroups.SequenceEqual(itemGroups)
    End Function

    ''' <summary>
    ''' Sort requests raised by the bound list go through the same path as direct SortBy calls,
    ''' including the SortChanged event.
    ''' </summary>
    Private Sub OnVisibleSortRequested(sender As Object,
                                       e As ECloudSortRequestedEventArgs)
        SortBy(e.PropertyName, e.Direction)
    End Sub
End Class

''' <summary>
''' Immutable uid/text pair, so a snapshot can be read while the store keeps changing.
''' </summary>
Friend NotInheritable Class ECloudSystemSearchEntry
    Public Sub New(uid As String, searchText As String)
        Me.Uid = uid
        Me.SearchText = searchText
    End Sub

    Public ReadOnly Property Uid As String
    Public ReadOnly Property SearchText As String
End Class

' Serves as the grid's data source for UserCoreSystem rows and keeps a UID-to-row index for
' targeted refreshes. Sorting is reported, not performed: when the grid asks to sort, the list
' records the requested column and direction and raises SortRequested, leaving any reordering to
' the handler. ReplaceAll rebuilds the content and the index in one pass, and NotifyItemChanged
' refreshes a single row by UID.
Imports System.Collections.Generic
Imports System.ComponentModel

''' <summary>Ordered container for the visible list, with native notification to the grid.</summary>
Friend NotInheritable Class ECloudSystemsBindingList
    Inherits BindingList(Of UserCoreSystem)
    Private _isSorted As Boolean
    Private _sortProperty As PropertyDescriptor
    Private _sortDirection As ListSortDirection


    ''' <summary>Event requested by the grid sort column.</summary>
    Public Event SortRequested(ByVal sender As Object, ByVal e As ECloudSortRequestedEventArgs)

    ''' <summary>Sorting is demanded by the Grid.</summary>
    Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore As Boolean
        Get
            Return _isSorted
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore As PropertyDescriptor
        Get
            Return _sortProperty
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore As ListSortDirection
        Get
            Return _sortDirection
        End Get
    End Property


    ''' <summary>
    ''' No items are moved here, and a null property leaves both the sort state and the event
    ''' untouched.
    ''' </summary>
    Protected Overrides Sub ApplySortCore(ByVal [property] As PropertyDescriptor, ByVal direction As ListSortDirection)
        If [property] Is Nothing Then Return
        SetSortState([property], direction)
        RaiseEvent SortRequested(Me, New ECloudSortRequestedEventArgs([property].Name, direction))
    End Sub


    ''' <summary>
    ''' Can also be called from outside to mark a sort state without raising SortRequested, and
    ''' passing Nothing marks the list unsorted.
    ''' </summary>
    Friend Sub SetSortState(ByVal [property] As PropertyDescriptor, ByVal direction As ListSortDirection)
        _sortProperty = [property]
        _sortDirection = direction
        _isSorted = [property] IsNot Nothing
    End Sub

    ''' <summary>
    ''' Keeps the last direction and clears only the sorted flag and the property.
    ''' </summary>
    Protected Overrides Sub RemoveSortCore()


        _isSorted = False
        _sortProperty = Nothing
    End Sub

    ''' <summary>
    ''' Maps each visible UID to its row position, and only ReplaceAll rebuilds it.
    ''' </summary>
    ReadOnly _visibleIndexByUid As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

    ''' <summary>Replaces the visible content and rebuilds the index by UID.</summary>
    Public Sub ReplaceAll(ByVal items As IEnumerable(Of UserCoreSystem))

        ' Suppressing change events during the refill avoids one notification per row, and the
        ' single ResetBindings at the end tells the grid to reload everything.
        RaiseListChangedEvents = False
        ClearItems()
        For Each entry In items

            Add(entry)
        Next
        RaiseListChangedEvents = True
        ' With duplicate UIDs the index points to the last row holding that UID.
        _visibleIndexByUid.Clear()
        For i As Integer = 0 To Count - 1
            _visibleIndexByUid(Item(i).uid) = i
        Next
        ResetBindings()
    End Sub


    ''' <summary>Notifies the grid of the update of a specific line and resets its cells.</summary>
    Public Sub NotifyItemChanged(ByVal uid As String)
        Dim index As Integer
        ' UIDs that are not in the visible list are ignored.
        If _visibleIndexByUid.TryGetValue(uid, index) Then ResetItem(index)
    End Sub

End Class

''' <summary>Request for sorting columns from the grid.</summary>
Friend NotInheritable Class ECloudSortRequestedEventArgs
    Inherits EventArgs


    Private _PropertyName As String


    Public ReadOnly Property PropertyName As String
        Get
            Return _PropertyName
        End Get
    End Property


    Private _Direction As System.ComponentModel.ListSortDirection


    Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection
        Get
            Return _Direction
        End Get
    End Property


    ''' <summary>
    ''' Carries the property name and direction from ApplySortCore to the SortRequested handlers.
    ''' </summary>
    Public Sub New(ByVal propertyName As String, ByVal direction As ListSortDirection)
        _PropertyName = propertyName
        _Direction = direction
    End Sub

End Class

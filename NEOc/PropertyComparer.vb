Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Reflection

Public Class PropertyComparer(Of T)
    Implements IComparer(Of T)
    ' The Comparer to compare the Descriptor for the Property
    Private ReadOnly valueComparer As IComparer
    ' The Property Descriptor to be sorted
    Private currentDescriptor As PropertyDescriptor
    ' To specify the direction of sorting.
    Private reverse As Integer

    Public Sub New(ByVal [property] As PropertyDescriptor, ByVal direction As ListSortDirection)
        'To specify the Descriptor and direction of sorting in the Constructor
        currentDescriptor = [property]
        Dim comparerForPropertyType As Type = GetType(Comparer(Of )).MakeGenericType([property].PropertyType)
        valueComparer = CType(comparerForPropertyType.InvokeMember("Default", BindingFlags.[Static] Or BindingFlags.GetProperty Or BindingFlags.Public, Nothing, Nothing, Nothing), IComparer)
        ' Set the Compare method for the DefaultComparer

        SetListSortDirection(direction)
        'Set the Direction for the Sort.

    End Sub

    Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
        'Called in the Sort Method
        'To Compare the objects to be Sorted
        'Here, it compares the objects contained in the Properties of the Object to be sorted.
        Return reverse * valueComparer.Compare(currentDescriptor.GetValue(x), currentDescriptor.GetValue(y))
    End Function

    Private Sub SetPropertyDescriptor(ByVal descriptor As PropertyDescriptor)
        currentDescriptor = descriptor
    End Sub

    Private Sub SetListSortDirection(ByVal direction As ListSortDirection)
        reverse = (If(direction = ListSortDirection.Ascending, 1, -1))
    End Sub

    Public Sub SetPropertyAndDirection(ByVal descriptor As PropertyDescriptor, ByVal direction As ListSortDirection)
        SetPropertyDescriptor(descriptor)
        SetListSortDirection(direction)
    End Sub
End Class

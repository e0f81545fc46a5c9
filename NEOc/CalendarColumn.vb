Imports System.Runtime.InteropServices
Imports System.Security.Permissions
' custom events and properties for calendar and combo box with ListBox
' combo box with ListBox shows list of elements as list box in column
' user have to toggle list for check/uncheck value on mouse click

''' <summary>
''' Implementation of Custom data grid view Column.
''' </summary>
''' <remarks></remarks>
Public Class CalendarColumn
    Inherits DataGridViewColumn

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    ''' <remarks><seealso cref="CalendarCell" /></remarks>
    Public Sub New()
        ' Every cell this column adds is cloned from the CalendarCell template given here.
        MyBase.New(New CalendarCell())
    End Sub

    ''' <summary>
    ''' Sets the cell template of the column. 
    ''' </summary>
    ''' <value>Data Grid View Cell.<see cref="DataGridViewCell" /> </value>   
    ''' <remarks>If an invalid cell type is used <see cref="InvalidCastException" /></remarks>
    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)
            ' The test passes for Nothing, for CalendarCell, and for any type derived
            ' from CalendarCell. Any other cell type throws.
            If value IsNot Nothing AndAlso Not GetType(CalendarCell).IsAssignableFrom(value.[GetType]()) Then
                Throw New InvalidCastException("Must be a CalendarCell")
            End If
            MyBase.CellTemplate = value
        End Set
    End Property
End Class

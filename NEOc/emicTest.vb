' Declares a sortable pair of property name and order number, and a test settings class whose
' string properties are grouped into categories. Each property carries a filter attribute that
' names the Filtro property and gives a comma-separated list of FilterSelect member names. Sorting
' a list of PropertyOrderPair values gives ascending order numbers, with names in string order
' within each number. emicTest inherits from clsFilterablePropertyBase; the code here supplies
' Filtro, which starts at All, and the attribute data on each property.
Imports System.ComponentModel

Public Class PropertyOrderPair
    Implements IComparable

    Private _order As Integer
    Private _name As String

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public Sub New(name As String, order As Integer)
        _order = order
        _name = name
    End Sub

    ''' <summary>
    ''' A lower order sorts first, and equal orders fall back to the culture-sensitive
    ''' String.Compare on the names. Example: ("B", 1) against ("A", 2) returns -1, and ("B", 3)
    ''' against ("A", 3) returns a positive value. An argument of another type makes DirectCast
    ''' throw InvalidCastException, and Nothing leads to a NullReferenceException when _order is
    ''' read.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Dim otherOrder = DirectCast(obj, PropertyOrderPair)._order
        If (otherOrder = _order) Then
            Dim otherName = DirectCast(obj, PropertyOrderPair)._name
            Return String.Compare(_name, otherName)
        ElseIf (otherOrder > _order) Then
            Return -1
        Else
            Return 1
        End If
    End Function

End Class

Public Class emicTest
    Inherits clsFilterablePropertyBase

    Enum FilterSelect
        None = 0
        All = 1
        State = 2
        Info = 3
        General = 4
        Buttons = 5
        Chime = 6
        Priority = 7

    End Enum

    ''' <summary>
    ''' The constructor runs after field initializers and replaces this State with All, so every new
    ''' instance starts at All.
    ''' </summary>
    Private _filtro As FilterSelect = FilterSelect.State

    ''' <summary>
    ''' Zone Buttons gets order 1 and Function Buttons gets 2 in their JdCategory attributes, the
    ''' reverse of the order in which they are declared below.
    ''' </summary>
    Const CATEGORY_ORDER_FUNCTION_BUTTONS = 2
    Const CATEGORY_ORDER_ZONE_BUTTONS = 1

    Public Sub New()
        _filtro = FilterSelect.All
    End Sub

#Region "Propiedades"


    ''' <summary>
    ''' Filtro's own filter list is empty. Every other property lists "All" plus exactly one
    ''' category member, and no property lists None.
    ''' </summary>
    <clsDynamicPropertyFilter("Filtro", "")>
    Public Property Filtro As FilterSelect
        Get
            Return _filtro
        End Get
        Set(value As FilterSelect)
            _filtro = value
        End Set
    End Property

    <CategoryAttribute("State")>
    <Description("State 1")>
    <clsDynamicPropertyFilter("Filtro", "All,State")>
    Public Property State1 As String = ""
    <CategoryAttribute("State")>
    <Description("State 2")>
    <clsDynamicPropertyFilter("Filtro", "All,State")>
    Public Property State2 As String = ""

    <CategoryAttribute("Info")>
    <Description("Info 1")>
    <clsDynamicPropertyFilter("Filtro", "All,Info")>
    Public Property Info1 As String = ""

    <CategoryAttribute("Info")>
    <Description("Info 2")>
    <clsDynamicPropertyFilter("Filtro", "All,Info")>
    Public Property Info2 As String = ""

    <CategoryAttribute("Info")>
    <Description("Info 3")>
    <clsDynamicPropertyFilter("Filtro", "All,Info")>
    Public Property Info3 As String = ""

    <CategoryAttribute("General")>
    <Description("General 1")>
    <clsDynamicPropertyFilter("Filtro", "All,General")>
    Public Property General1 As String = ""
    <CategoryAttribute("General")>
    <Description("General 2")>
    <clsDynamicPropertyFilter("Filtro", "All,General")>
    Public Property General2 As String = ""
    ''' <summary>
    ''' The function and zone buttons use JdCategory with an order number, whereas the other groups
    ''' use the standard CategoryAttribute with no order.
    ''' </summary>
    <JdCategory("Function Buttons", CATEGORY_ORDER_FUNCTION_BUTTONS)>
    <Description("Function Button 1")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property F1 As String = ""
    <JdCategory("Function Buttons", CATEGORY_ORDER_FUNCTION_BUTTONS)>
    <Description("Function Button 2")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property F2 As String = ""
    <JdCategory("Function Buttons", CATEGORY_ORDER_FUNCTION_BUTTONS)>
    <Description("Function Button 3")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property F3 As String = ""
    <JdCategory("Function Buttons", CATEGORY_ORDER_FUNCTION_BUTTONS)>
    <Description("Function Button 4")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property F4 As String = ""
    <JdCategory("Function Buttons", CATEGORY_ORDER_FUNCTION_BUTTONS)>
    <Description("Function Button 5")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property F5 As String = ""
    ''' <summary>
    ''' The zone buttons carry the same "All,Buttons" list as the function buttons, so both
    ''' categories are tagged with the single Buttons member.
    ''' </summary>
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 1")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property Z1 As String = ""
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 2")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property Z2 As String = ""
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 3")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property Z3 As String = ""
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 4")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property Z4 As String = ""
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 5")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property Z5 As String = ""
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 6")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property Z6 As String = ""
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 7")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    Public Property Z7 As String = ""
    ''' <summary>
    ''' Only Z8 names a TypeConverter; ComboBoxFiltered takes over its value conversion from the
    ''' default string converter.
    ''' </summary>
    <JdCategory("Zone Buttons", CATEGORY_ORDER_ZONE_BUTTONS)>
    <Description("Zone Button 8")>
    <clsDynamicPropertyFilter("Filtro", "All,Buttons")>
    <TypeConverter(GetType(ComboBoxFiltered))>
    Public Property Z8 As String = ""

    <CategoryAttribute("Chime")>
    <Description("Chime 1")>
    <clsDynamicPropertyFilter("Filtro", "All,Chime")>
    Public Property Chime1 As String = ""

    <CategoryAttribute("Chime")>
    <Description("Chime 2")>
    <clsDynamicPropertyFilter("Filtro", "All,Chime")>
    Public Property Chime2 As String = ""

    ''' <summary>
    ''' Tagged with the Priority member, the last FilterSelect value.
    ''' </summary>
    <CategoryAttribute("Priority")>
    <Description("Priority")>
    <clsDynamicPropertyFilter("Filtro", "All,Priority")>
    Public Property Prio As String = ""

#End Region
End Class

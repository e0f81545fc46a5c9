Imports System.ComponentModel

''' <summary>
''' Muestra la propiedad sólo cuando el valor de la propiedad PropertyName es uno de los nombres
''' de ShowOn (lista separada por comas). Con ShowOn vacío se muestra siempre.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class clsDynamicPropertyFilter
    Inherits Attribute

    ''' <summary>
    ''' Names the sibling property whose current value decides whether the tagged property is shown.
    ''' </summary>
    Public ReadOnly Property PropertyName As String
    Public ReadOnly Property ShowOn As String

    Public Sub New(ByVal propertyName As String, ByVal showOn As String)
        Me.PropertyName = propertyName
        Me.ShowOn = showOn
    End Sub

    ''' <summary>
    ''' Splits ShowOn at commas, trims each name and compares it with the value's text, ignoring
    ''' case; for example, ShowOn "UDP, RS485" with a value that prints as "rs485" gives True. A
    ''' Nothing value gives False unless ShowOn is empty.
    ''' </summary>
    Public Function fbShowFor(ByVal value As Object) As Boolean
        If String.IsNullOrEmpty(ShowOn) Then Return True
        If value Is Nothing Then Return False
        For Each name As String In ShowOn.Split(","c)
            If String.Equals(name.Trim(), value.ToString(), StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

End Class

''' <summary>
''' Base de los objetos mostrados en un PropertyGrid cuyas propiedades se filtran con
''' clsDynamicPropertyFilter: el grid sólo recibe las propiedades que pasan el filtro.
''' </summary>
Public Class clsFilterablePropertyBase
    Implements ICustomTypeDescriptor

    ''' <summary>
    ''' Properties without the filter attribute are always kept. Each filtered property is kept only
    ''' when fbShowFor accepts the current value of its selector property.
    ''' </summary>
    Public Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' The True argument skips this custom descriptor, so the call reads the type's own
        ' properties instead of coming back into this method.
        Dim all As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me, attributes, True)
        Dim shown As New List(Of PropertyDescriptor)
        For Each pd As PropertyDescriptor In all
            Dim f As clsDynamicPropertyFilter = TryCast(pd.Attributes(GetType(clsDynamicPropertyFilter)), clsDynamicPropertyFilter)
            ' The selector is looked up in the unfiltered collection, so a hidden selector still
            ' controls its dependents. A name that is not found gives Nothing, and the property
            ' then shows only when ShowOn is empty.
            Dim selector As PropertyDescriptor = If(f Is Nothing, Nothing, all(f.PropertyName))
            If f Is Nothing OrElse f.fbShowFor(If(selector Is Nothing, Nothing, selector.GetValue(Me))) Then shown.Add(pd)
        Next
        Return New PropertyDescriptorCollection(shown.ToArray())
    End Function

    Public Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
        ' Nothing means no attribute filter is applied before the dynamic filtering.
        Return GetProperties(Nothing)
    End Function

    ''' <summary>
    ''' This and the members below return the standard reflection results, with True bypassing this
    ''' descriptor to avoid recursion.
    ''' </summary>
    Public Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
        Return TypeDescriptor.GetAttributes(Me, True)
    End Function

    Public Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
        Return TypeDescriptor.GetClassName(Me, True)
    End Function

    Public Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
        Return TypeDescriptor.GetComponentName(Me, True)
    End Function

    Public Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
        Return TypeDescriptor.GetConverter(Me, True)
    End Function

    Public Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
        Return TypeDescriptor.GetDefaultEvent(Me, True)
    End Function

    Public Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
        Return TypeDescriptor.GetDefaultProperty(Me, True)
    End Function

    Public Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
        Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
    End Function

    Public Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, True)
    End Function

    Public Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
        Return TypeDescriptor.GetEvents(Me, attributes, True)
    End Function

    ''' <summary>
    ''' Every descriptor returned by GetProperties belongs to this object, so values are read and
    ''' written on Me.
    ''' </summary>
    Public Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function

End Class

''' <summary>
''' Conversor de las propiedades que se editan con una lista filtrada (texto).
''' </summary>
Public Class ComboBoxFiltered
    Inherits StringConverter
End Class

Imports System.ComponentModel

''' <summary>
''' Categoría de una propiedad del equipo, con su orden entre categorías (ascendente).
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class JdCategory
    Inherits CategoryAttribute

    Public ReadOnly Property Order As Integer

    Public Sub New(ByVal name As String, ByVal order As Integer)
        MyBase.New(name)
        Me.Order = order
    End Sub

End Class

''' <summary>
''' Descripción de una propiedad del equipo.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class JdDescription
    Inherits DescriptionAttribute

    Public Sub New(ByVal description As String)
        MyBase.New(description)
    End Sub

End Class

''' <summary>
''' Nombre mostrado de una propiedad del equipo.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class JdDisplayName
    Inherits DisplayNameAttribute

    Public Sub New(ByVal displayName As String)
        MyBase.New(displayName)
    End Sub

End Class

''' <summary>
''' Orden de una propiedad dentro de su categoría; PropertyOrderPair ordena por él y luego por
''' nombre.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class PropertyOrder
    Inherits Attribute

    Public ReadOnly Property Order As Integer

    Public Sub New(ByVal order As Integer)
        Me.Order = order
    End Sub

End Class

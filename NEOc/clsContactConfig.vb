#Region " libraries "

Imports System.Configuration

#End Region

''' <summary>
''' Configuration section exposing one collection of contact elements under the "Contacts" element.
''' In the configuration file, entries inside it are written as add, clear and remove elements.
''' </summary>
Public Class clsContactConfig
    Inherits System.Configuration.ConfigurationSection

#Region "Properties"

    <ConfigurationProperty("Contacts", IsDefaultCollection:=False)> _
    <ConfigurationCollection(GetType(clsContactList), _
        AddItemName:="add", ClearItemsName:="clear", _
        RemoveItemName:="remove")> _
    Public ReadOnly Property Contacts() As clsContactList
        Get
            ' The base indexer returns the collection that the configuration system built from the
            ' "Contacts" element. The cast gives callers typed access to clsContactList.
            Return CType(MyBase.Item("Contacts"), clsContactList)
        End Get
    End Property

    ''' <summary>
    ''' Returning False lets code change the loaded section in memory, for example adding contacts
    ''' before the configuration is saved.
    ''' </summary>
    Public Overrides Function IsReadOnly() As Boolean
        Return False
    End Function

#End Region

End Class

#Region ""
''' <summary>
''' One contact entry. Each value is kept in the base element's property bag under its lowercase
''' attribute name, so the getters and setters read and write the same keys that appear in the
''' configuration file.
''' </summary>
Public Class clsContactObject
    Inherits System.Configuration.ConfigurationElement

    Public Sub New(ByVal name As String, ByVal company As String, ByVal address As String, ByVal email As String, ByVal telephone As String)
        Me.Name = name
        Me.Company = company
        Me.Address = address
        Me.eMail = email
        Me.Telephone = telephone
    End Sub

    ''' <summary>
    ''' The collection's CreateNewElement uses this parameterless constructor, which sets all five
    ''' attributes to empty strings before the configuration system fills them from the file.
    ''' </summary>
    Public Sub New()
        Name = String.Empty
        Company = String.Empty
        Address = String.Empty
        eMail = String.Empty
        Telephone = String.Empty
    End Sub

    ''' <summary>
    ''' The name is the collection key: GetElementKey returns it, and lookup by name and both Remove
    ''' overloads go through it.
    ''' </summary>
    <ConfigurationProperty("name", DefaultValue:="", IsRequired:=True, IsKey:=True)> _
    Public Property Name() As String
        Get
            Return CStr(MyBase.Item("name"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("name") = value
        End Set
    End Property

    <ConfigurationProperty("company", DefaultValue:="", IsRequired:=True)> _
    Public Property Company() As String
        Get
            Return CStr(MyBase.Item("company"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("company") = value
        End Set
    End Property

    <ConfigurationProperty("address", DefaultValue:="", IsRequired:=True)> _
    Public Property Address() As String
        Get
            Return CStr(MyBase.Item("address"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("address") = value
        End Set
    End Property

    <ConfigurationProperty("email", DefaultValue:="", IsRequired:=True)> _
    Public Property eMail() As String
        Get
            Return CStr(MyBase.Item("email"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("email") = value
        End Set
    End Property

    <ConfigurationProperty("telephone", DefaultValue:="", IsRequired:=True)> _
    Public Property Telephone() As String
        Get
            Return CStr(MyBase.Item("telephone"))
        End Get
        Set(ByVal value As String)
            MyBase.Item("telephone") = value
        End Set
    End Property

    Public Overrides Function IsReadOnly() As Boolean
        Return False
    End Function

End Class

''' <summary>
''' Contacts are keyed by name. The AddRemoveClearMap type lets the file use the add, remove and
''' clear element names declared on the section's Contacts property.
''' </summary>
Public Class clsContactList
    Inherits System.Configuration.ConfigurationElementCollection

    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.AddRemoveClearMap
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As System.Configuration.ConfigurationElement
        Return New clsContactObject()
    End Function

    ''' <summary>
    ''' The base collection calls this for every key-based operation, including Item(name),
    ''' Remove(name) and Remove(contact).
    ''' </summary>
    Protected Overrides Function GetElementKey(ByVal element As System.Configuration.ConfigurationElement) As Object
        Return CType(element, clsContactObject).Name
    End Function

    Default Public Overloads Property Item(ByVal index As Integer) As clsContactObject
        Get
            Return CType(MyBase.BaseGet(index), clsContactObject)
        End Get
        Set(ByVal value As clsContactObject)
            ' Setting an item by index replaces it: any element already at that position is
            ' removed first, then the new one is inserted at the same index.
            If MyBase.BaseGet(index) IsNot Nothing Then
                MyBase.BaseRemoveAt(index)
            End If
            MyBase.BaseAdd(index, value)
        End Set
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As clsContactObject
        Get
            Return CType(MyBase.BaseGet(Name), clsContactObject)
        End Get
    End Property

    Public Function IndexOf(ByVal contact As clsContactObject) As Integer
        Return MyBase.BaseIndexOf(contact)
    End Function

    ''' <summary>
    ''' Dispatches to the overridden single-argument BaseAdd below, so every Add call ends in
    ''' BaseAdd(element, False).
    ''' </summary>
    Public Overloads Sub Add(ByVal contact As clsContactObject)
        MyBase.BaseAdd(contact)
    End Sub

    Protected Overrides Sub BaseAdd(ByVal element As System.Configuration.ConfigurationElement)
        ' Passing False for throwIfExists means adding a contact whose name is already present
        ' does not raise an error from the base collection.
        MyBase.BaseAdd(element, False)
    End Sub

    Public Overloads Sub Remove(ByVal contact As clsContactObject)
        ' Membership is checked by element instance, but removal is done by the name key. A
        ' contact that is not in the list is ignored.
        If MyBase.BaseIndexOf(contact) >= 0 Then
            MyBase.BaseRemove(contact.Name)
        End If
    End Sub

    Public Sub RemoveAt(ByVal index As Integer)
        MyBase.BaseRemoveAt(index)
    End Sub

    Public Overloads Sub Remove(ByVal name As String)
        ' This overload removes by key directly, with no prior membership check.
        MyBase.BaseRemove(name)
    End Sub

    Public Overloads Sub Clear()
        MyBase.BaseClear()
    End Sub

    Public Overrides Function IsReadOnly() As Boolean
        Return False
    End Function

End Class

#End Region

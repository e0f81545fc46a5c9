' Defines a configuration section that can be changed at run time and holds a keyed list of
' contacts, each with name, company, address, email and telephone attributes. clsContactConfig
' exposes the "Contacts" collection. clsContactList stores clsContactObject elements keyed by Name
' and accepts add, remove and clear child elements. clsContactObject maps each property onto one
' configuration attribute. Each of the three types overrides IsReadOnly to return False.
Imports System.Configuration

Public Class clsContactConfig
    Inherits ConfigurationSection

    ''' <summary>
    ''' The list is read from a child element named "Contacts"; because IsDefaultCollection is
    ''' False, the add, remove and clear tags must sit inside that element rather than directly
    ''' under the section.
    ''' </summary>
    <ConfigurationProperty("Contacts", IsDefaultCollection:=False)>
    <ConfigurationCollection(GetType(clsContactList), AddItemName:="add", ClearItemsName:="clear", RemoveItemName:="remove")>
    Public ReadOnly Property Contacts() As clsContactList
        Get
            Return DirectCast(Me("Contacts"), clsContactList)
        End Get
    End Property

    ''' <summary>
    ''' Returning False lets callers add, change or remove contacts on a loaded section instead of
    ''' having it locked.
    ''' </summary>
    Public Overrides Function IsReadOnly() As Boolean
        Return False
    End Function

End Class

Public Class clsContactObject
    Inherits ConfigurationElement

    Public Sub New(name As String, company As String, address As String, email As String, telephone As String)
        Me.Name = name
        Me.Company = company
        Me.Address = address
        Me.eMail = email
        Me.Telephone = telephone
    End Sub

    ''' <summary>
    ''' CreateNewElement uses this constructor, so every new element starts with all five attributes
    ''' set to an empty string before its values are assigned.
    ''' </summary>
    Public Sub New()
        Me.Name = String.Empty
        Me.Company = String.Empty
        Me.Address = String.Empty
        Me.eMail = String.Empty
        Me.Telephone = String.Empty
    End Sub

    ''' <summary>
    ''' Name is the only key attribute, and GetElementKey returns it, so the string indexer and
    ''' Remove(name) in clsContactList match on this value.
    ''' </summary>
    <ConfigurationProperty("name", DefaultValue:="", IsRequired:=True, IsKey:=True)>
    Public Property Name() As String
        Get
            Return CStr(Me("name"))
        End Get
        Set(ByVal value As String)
            Me("name") = value
        End Set
    End Property

    <ConfigurationProperty("company", DefaultValue:="", IsRequired:=True)>
    Public Property Company() As String
        Get
            Return CStr(Me("company"))
        End Get
        Set(ByVal value As String)
            Me("company") = value
        End Set
    End Property

    <ConfigurationProperty("address", DefaultValue:="", IsRequired:=True)>
    Public Property Address() As String
        Get
            Return CStr(Me("address"))
        End Get
        Set(ByVal value As String)
            Me("address") = value
        End Set
    End Property

    <ConfigurationProperty("email", DefaultValue:="", IsRequired:=True)>
    Public Property eMail() As String
        Get
            Return CStr(Me("email"))
        End Get
        Set(ByVal value As String)
            Me("email") = value
        End Set
    End Property

    <ConfigurationProperty("telephone", DefaultValue:="", IsRequired:=True)>
    Public Property Telephone() As String
        Get
            Return CStr(Me("telephone"))
        End Get
        Set(ByVal value As String)
            Me("telephone") = value
        End Set
    End Property

    Public Overrides Function IsReadOnly() As Boolean
        Return False
    End Function

End Class

Public Class clsContactList
    Inherits ConfigurationElementCollection

    ''' <summary>
    ''' AddRemoveClearMap lets the configuration file build the list with add, remove and clear
    ''' child elements, with each entry identified by its key.
    ''' </summary>
    Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
        Get
            Return ConfigurationElementCollectionType.AddRemoveClearMap
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New clsContactObject()
    End Function

    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        Return DirectCast(element, clsContactObject).Name
    End Function

    ''' <summary>
    ''' The setter works by position: if a contact already occupies index, it is removed first and
    ''' value is then inserted at that same index, so replacing a slot leaves the count unchanged.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As clsContactObject
        Get
            Return DirectCast(BaseGet(index), clsContactObject)
        End Get
        Set(ByVal value As clsContactObject)
            If BaseGet(index) IsNot Nothing Then
                BaseRemoveAt(index)
            End If
            BaseAdd(index, value)
        End Set
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As clsContactObject
        Get
            Return DirectCast(BaseGet(Name), clsContactObject)
        End Get
    End Property

    Public Overloads Function IndexOf(ByVal contact As clsContactObject) As Integer
        Return BaseIndexOf(contact)
    End Function

    Public Overloads Sub Add(ByVal contact As clsContactObject)
        BaseAdd(contact)
    End Sub
    ''' <summary>
    ''' Passing False for throwIfExists means that adding a contact whose Name is already present
    ''' does not raise an exception.
    ''' </summary>
    Protected Overrides Sub BaseAdd(ByVal element As ConfigurationElement)
        BaseAdd(element, False)
    End Sub

    ''' <summary>
    ''' Nothing happens if the contact is not in the list; a contact that is found is removed by its
    ''' Name key, not by its position.
    ''' </summary>
    Public Overloads Sub Remove(ByVal contact As clsContactObject)
        If BaseIndexOf(contact) >= 0 Then
            BaseRemove(contact.Name)
        End If
    End Sub

    Public Overloads Sub RemoveAt(ByVal index As Integer)
        BaseRemoveAt(index)
    End Sub
    Public Overloads Sub Remove(ByVal name As String)
        BaseRemove(name)
    End Sub

    Public Overloads Sub Clear()
        BaseClear()
    End Sub

    Public Overrides Function IsReadOnly() As Boolean
        Return False
    End Function

End Class

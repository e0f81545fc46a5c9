Imports System.Configuration

''' <summary>
''' Section exposing the configured users as a clsUserList read from the "Users" element, whose
''' entries use add, clear and remove tags.
''' </summary>
Public Class clsUserConfig
	Inherits ConfigurationSection

	<ConfigurationProperty("Users", IsDefaultCollection:=False)> _
	<ConfigurationCollection(GetType(clsUserList), AddItemName:="add", ClearItemsName:="clear", RemoveItemName:="remove")> _
	Public ReadOnly Property Users() As clsUserList
		Get
			Return CType(Me("Users"), clsUserList)
		End Get
	End Property

	Public Overrides Function IsReadOnly() As Boolean
		Return False
	End Function

End Class

''' <summary>
''' Keeps users keyed by name: GetElementKey returns clsUserObject.Name, so two entries with the
''' same name share one key.
''' </summary>
Public Class clsUserList
	Inherits ConfigurationElementCollection

	Public Overrides ReadOnly Property CollectionType() As ConfigurationElementCollectionType
		Get
			' AddRemoveClearMap lets a configuration file add, remove or clear entries inherited
			' from a parent configuration level.
			Return ConfigurationElementCollectionType.AddRemoveClearMap
		End Get
	End Property

	Protected Overrides Function CreateNewElement() As ConfigurationElement
		' The configuration system calls this for each add element it reads; the values read from
		' the file then replace the constructor's defaults.
		Return New clsUserObject()
	End Function

	Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
		Return CType(element, clsUserObject).Name
	End Function

	Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As clsUserObject
		Get
			Return CType(MyBase.BaseGet(index), clsUserObject)
		End Get
	End Property

	Default Public Overloads ReadOnly Property Item(ByVal Name As String) As clsUserObject
		Get
			' Returns Nothing when no user has that name, while the index overload fails for a
			' position outside the collection.
			Return CType(MyBase.BaseGet(Name), clsUserObject)
		End Get
	End Property

	Public Overloads Sub Add(ByVal user As clsUserObject)
		' Passing False means adding a user whose name is already present does not throw.
		MyBase.BaseAdd(user, False)
	End Sub

	Public Overloads Sub Remove(ByVal name As String)
		MyBase.BaseRemove(name)
	End Sub

	Public Overloads Sub Clear()
		MyBase.BaseClear()
	End Sub

	Public Overrides Function IsReadOnly() As Boolean
		Return False
	End Function

End Class

Imports System.Configuration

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

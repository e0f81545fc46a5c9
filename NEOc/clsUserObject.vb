Imports System.Configuration

''' <summary>
''' One user entry with name as key, password, salt and profile, all stored as configuration
''' attributes.
''' </summary>
Public Class clsUserObject
	Inherits ConfigurationElement

	Public Sub New(name As String, pass As String, profile As clsUserProfile.appUserProfiles)
		' The salt is taken from the current clock ticks, so each new object gets a time-based
		' value; two objects created within the same tick share it.
		Salt = Now.Ticks.ToString
		Me.Name = name
		Me.Password = pass
		Me.Profile = profile
	End Sub

	''' <summary>
	''' Required by clsUserList.CreateNewElement; when an entry is read from the file, the stored
	''' attributes overwrite these values, including the salt.
	''' </summary>
	Public Sub New()
		Salt = Now.Ticks.ToString
		Name = "user"
		Password = String.Empty
		Profile = clsUserProfile.appUserProfiles.Undefined
	End Sub

	''' <summary>
	''' IsKey makes Name the key clsUserList uses, so names must be unique within the collection.
	''' </summary>
	<ConfigurationPropertyAttribute("name",
		DefaultValue:="default",
		IsRequired:=True,
		IsKey:=True)>
	Public Property Name() As String
		Get
			Return CType(Me("name"), String)
		End Get
		Set(value As String)
			Me("name") = value
		End Set
	End Property

	<ConfigurationPropertyAttribute("profile",
		DefaultValue:=clsUserProfile.appUserProfiles.ManufacturerProfile,
		IsRequired:=True)>
	Public Property Profile() As clsUserProfile.appUserProfiles
		Get
			Return CType(Me("profile"), String)
		End Get
		Set(value As clsUserProfile.appUserProfiles)
			Me("profile") = value
		End Set
	End Property

	<ConfigurationPropertyAttribute("password",
		DefaultValue:="",
		IsRequired:=True)>
	Public Property Password() As String
		Get
			Return CType(Me("password"), String)
		End Get
		Set(value As String)
			Me("password") = value
		End Set
	End Property

	<ConfigurationPropertyAttribute("salt",
		DefaultValue:="1234567890",
		IsRequired:=True)>
	Public Property Salt() As String
		Get
			Return CType(Me("salt"), String)
		End Get
		Set(value As String)
			Me("salt") = value
		End Set
	End Property
	''' <summary>
	''' False lets the attributes be set in code, which both constructors do.
	''' </summary>
	Public Overrides Function IsReadOnly() As Boolean
		Return False
	End Function

End Class

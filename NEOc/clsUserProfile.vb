Imports System.Collections
Imports NEOc.My.Resources

''' <summary>
''' Maps a user profile to a fixed set of permissions held as one bit per appPermissions member; the
''' set is decided in the constructor and cannot be changed from outside the class.
''' </summary>
<Serializable()>
Public Class clsUserProfile
#Region " Profiles and Permissions "

	Public Enum appUserProfiles
		ManufacturerProfile
		SuperadminProfile
		AdministratorProfile
		InstallerProfile
		MaintainerProfile
		OperatorProfile
		ReporterProfile
		Undefined
	End Enum
	''' <summary>
	''' Each member's numeric value is its bit index in _permisions, e.g. PAS_Conf = 4; reordering
	''' members changes which bit each permission reads.
	''' </summary>
	Public Enum appPermissions
		DEV_View
		PAS_View
		VAS_View
		DEV_Conf
		PAS_Conf
		VAS_Conf
		USR_Conf
		DEV_Logs
		NEO_Advanced
		NEO_Manufacturer
		PRJ_Save
		PRJ_Upload
		Preferences
	End Enum

#End Region

#Region " Profile "

	Private _level As appUserProfiles

	''' <summary>
	''' Starts with every bit False and no profile-based setup; it can only be called from inside
	''' the class.
	''' </summary>
	Private Sub New()
		_permisions = New BitArray([Enum].GetValues(GetType(appPermissions)).Length)
		_permisions.SetAll(False)
	End Sub

	Sub New(type As appUserProfiles)
		' The array length follows the number of appPermissions members, currently 13, so a new
		' permission gets a bit automatically but stays False for every profile until it is set
		' below.
		_permisions = New BitArray([Enum].GetValues(GetType(appPermissions)).Length)
		_level = type
		' Profiles widen step by step: Reporter gets only the three views, Operator has 5 bits,
		' Maintainer 9, Superadmin, Installer and Administrator share 12, and only Manufacturer
		' also gets NEO_Manufacturer, setting all 13. Undefined matches no case and keeps every
		' bit False.
		Select Case _level
			Case appUserProfiles.ManufacturerProfile
				pSetPermission(appPermissions.DEV_Conf, True)
				pSetPermission(appPermissions.DEV_Logs, True)
				pSetPermission(appPermissions.DEV_View, True)
				pSetPermission(appPermissions.PAS_Conf, True)
				pSetPermission(appPermissions.PAS_View, True)
				pSetPermission(appPermissions.USR_Conf, True)
				pSetPermission(appPermissions.VAS_Conf, True)
				pSetPermission(appPermissions.VAS_View, True)
				pSetPermission(appPermissions.NEO_Advanced, True)
				pSetPermission(appPermissions.NEO_Manufacturer, True)
				pSetPermission(appPermissions.PRJ_Save, True)
				pSetPermission(appPermissions.PRJ_Upload, True)
				pSetPermission(appPermissions.Preferences, True)
			Case appUserProfiles.SuperadminProfile,
				 appUserProfiles.InstallerProfile,
				 appUserProfiles.AdministratorProfile
				pSetPermission(appPermissions.DEV_Conf, True)
				pSetPermission(appPermissions.DEV_Logs, True)
				pSetPermission(appPermissions.DEV_View, True)
				pSetPermission(appPermissions.PAS_Conf, True)
				pSetPermission(appPermissions.PAS_View, True)
				pSetPermission(appPermissions.USR_Conf, True)
				pSetPermission(appPermissions.VAS_Conf, True)
				pSetPermission(appPermissions.VAS_View, True)
				pSetPermission(appPermissions.NEO_Advanced, True)
				pSetPermission(appPermissions.PRJ_Save, True)
				pSetPermission(appPermissions.PRJ_Upload, True)
				pSetPermission(appPermissions.Preferences, True)
			' Compared with the shared administrator set, this one leaves out VAS_Conf,
			' NEO_Advanced and PRJ_Save.
			Case appUserProfiles.MaintainerProfile
				pSetPermission(appPermissions.DEV_Conf, True)
				pSetPermission(appPermissions.DEV_Logs, True)
				pSetPermission(appPermissions.DEV_View, True)
				pSetPermission(appPermissions.PAS_Conf, True)
				pSetPermission(appPermissions.PAS_View, True)
				pSetPermission(appPermissions.USR_Conf, True)
				pSetPermission(appPermissions.VAS_View, True)
				pSetPermission(appPermissions.PRJ_Upload, True)
				pSetPermission(appPermissions.Preferences, True)
			' Operator can configure PAS but only view DEV and VAS, and has no USR_Conf or project
			' permissions.
			Case appUserProfiles.OperatorProfile
				pSetPermission(appPermissions.DEV_View, True)
				pSetPermission(appPermissions.DEV_Logs, True)
				pSetPermission(appPermissions.PAS_Conf, True)
				pSetPermission(appPermissions.PAS_View, True)
				pSetPermission(appPermissions.VAS_View, True)
			Case appUserProfiles.ReporterProfile
				pSetPermission(appPermissions.DEV_View, True)
				pSetPermission(appPermissions.PAS_View, True)
				pSetPermission(appPermissions.VAS_View, True)
		End Select
	End Sub

	Public ReadOnly Property Level As appUserProfiles
		Get
			Return _level
		End Get
	End Property

#End Region

#Region " Profiles "

	''' <summary>
	''' Gives the display name from StringResources; Undefined, and any value outside the listed
	''' members, gives an empty string.
	''' </summary>
	Public Shared Function fsGetProfileName(prof As appUserProfiles) As String
		Select Case prof
			Case appUserProfiles.ManufacturerProfile
				Return StringResources.Fabricante
			Case appUserProfiles.SuperadminProfile
				Return StringResources.Superadmin
			Case appUserProfiles.AdministratorProfile
				Return StringResources.Administrador
			Case appUserProfiles.InstallerProfile
				Return StringResources.Instalador
			Case appUserProfiles.MaintainerProfile
				Return StringResources.Mantenedor
			Case appUserProfiles.OperatorProfile
				Return StringResources.Operador
			Case appUserProfiles.ReporterProfile
				Return StringResources.Informador
			Case Else
				Return String.Empty
		End Select
	End Function

	''' <summary>
	''' Reverse of fsGetProfileName: matching is exact against the same resource strings, so any
	''' text that differs from them, including an empty string, yields Undefined.
	''' </summary>
	Public Shared Function fsGetProfileValue(prof As String) As appUserProfiles
		Select Case prof
			Case StringResources.Fabricante
				Return appUserProfiles.ManufacturerProfile
			Case StringResources.Superadmin
				Return appUserProfiles.SuperadminProfile
			Case StringResources.Administrador
				Return appUserProfiles.AdministratorProfile
			Case StringResources.Instalador
				Return appUserProfiles.InstallerProfile
			Case StringResources.Mantenedor
				Return appUserProfiles.MaintainerProfile
			Case StringResources.Operador
				Return appUserProfiles.OperatorProfile
			Case StringResources.Informador
				Return appUserProfiles.ReporterProfile
			Case Else
				Return appUserProfiles.Undefined
		End Select
	End Function

	''' <summary>
	''' Same mapping as the shared overload, applied to this instance's level.
	''' </summary>
	Public Function fsGetProfileName() As String
		Select Case _level
			Case appUserProfiles.ManufacturerProfile
				Return StringResources.Fabricante
			Case appUserProfiles.SuperadminProfile
				Return StringResources.Superadmin
			Case appUserProfiles.AdministratorProfile
				Return StringResources.Administrador
			Case appUserProfiles.InstallerProfile
				Return StringResources.Instalador
			Case appUserProfiles.MaintainerProfile
				Return StringResources.Mantenedor
			Case appUserProfiles.OperatorProfile
				Return StringResources.Operador
			Case appUserProfiles.ReporterProfile
				Return StringResources.Informador
			Case Else
				Return String.Empty
		End Select
	End Function

#End Region

#Region " Permissions "

	Private _permisions As BitArray

	Function fbGetPermission(p As appPermissions) As Boolean
		' Indexes the bit array by the enum's numeric value, e.g.
		' fbGetPermission(appPermissions.USR_Conf) reads bit 6.
		Return _permisions.[Get](p)
	End Function

	''' <summary>
	''' Private, so permissions are only ever set by the constructor's profile mapping.
	''' </summary>
	Private Sub pSetPermission(p As appPermissions, v As Boolean)
		_permisions.[Set](p, v)
	End Sub

#End Region


End Class

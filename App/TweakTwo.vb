' Exposes one on/off tweak kept as a flag under the Explorer FlyoutMenuSettings key in the current
' user hive. The getter and setter pass the same key path to RegistryFlagHelper. Title returns a
' fixed English literal instead of going through Localizator. Each accessor resets
' RegistryTweakBase._baseKey first.
Imports Interfaces

Public Class TweakTwo
	Inherits RegistryTweakBase
	Implements IBooleanTweaker

	Public ReadOnly Property Title$ Implements IBooleanTweaker.Name
		Get
			Return "Disable hibernate"
		End Get
	End Property

	Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
		Get
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			Return RegistryTweakBase.RegistryFlagHelper.IsFlagSet("Software\Microsoft\Windows\CurrentVersion\Explorer\FlyoutMenuSettings", "")
		End Get
		Set(ByVal Disable As Boolean)
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			RegistryTweakBase.RegistryFlagHelper.SetFlag("Software\Microsoft\Windows\CurrentVersion\Explorer\FlyoutMenuSettings", "", Disable)
		End Set
	End Property

	Public ReadOnly Property Description() As String Implements IBooleanTweaker.Description
		Get
			Return Nothing
		End Get
	End Property
End Class

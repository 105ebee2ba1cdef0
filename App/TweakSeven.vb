Imports Interfaces

Public Class TweakSeven
	Inherits RegistryTweakBase
	Implements IBooleanTweaker

	Public ReadOnly Property Title$ Implements IBooleanTweaker.Name
		Get
			Return Localizator.SG.Tr("Disable UMS for photo", 2259)
		End Get
	End Property
	Public ReadOnly Property Description() As String Implements IBooleanTweaker.Description
		Get
			Return (Localizator.SG.Tr("Disable UMS for photo", 2260))
		End Get
	End Property


	Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
		Get
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			Return RegistryTweakBase.RegistryFlagHelper.IsFlagSet("", "")
		End Get
		Set(ByVal Value As Boolean)
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			RegistryTweakBase.RegistryFlagHelper.SetFlag("", "", Value)
		End Set
	End Property

End Class

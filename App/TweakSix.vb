' Exposes one on/off tweak stored as a current-user flag through RegistryFlagHelper, where the
' getter returns IsFlagSet and the setter passes the new state to SetFlag. Each accessor assigns
' CurrentUser to RegistryTweakBase._baseKey first, because every tweak writes that field.
Imports Interfaces

Public Class TweakSix
	Inherits RegistryTweakBase
	Implements IBooleanTweaker

	Public ReadOnly Property Title$ Implements IBooleanTweaker.Name
		Get
			Return Localizator.SG.Tr("Disable policy for ""run as"" ", 2258)
		End Get
	End Property

	Public Property Enabled As Boolean Implements IBooleanTweaker.Value
		Get
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			Dim temp As Boolean = RegistryTweakBase.RegistryFlagHelper.IsFlagSet("", "")
			Return temp
		End Get
		Set(ByVal value As Boolean)
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			RegistryTweakBase.RegistryFlagHelper.SetFlag("", "", value)
		End Set
	End Property

	Public ReadOnly Property Description() As String Implements IBooleanTweaker.Description
		Get
			Return Nothing
		End Get
	End Property
End Class

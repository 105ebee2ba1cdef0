' Exposes one on/off tweak whose state is read with RegistryFlagHelper.IsFlagSet and written with
' SetFlag under the current user hive. Both accessors first assign CurrentUser to
' RegistryTweakBase._baseKey, since every tweak sets that field before its own registry access.
Imports Interfaces

Public Class TweakFive
	Inherits RegistryTweakBase
	Implements IBooleanTweaker

	Public ReadOnly Property Title$ Implements IBooleanTweaker.Name
		Get
			Return Localizator.SG.Tr("Disable policy for run app as any user in Explorer", 2257)
		End Get
	End Property

	Public Property Enabled As Boolean Implements IBooleanTweaker.Value
		Get
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			Return RegistryTweakBase.RegistryFlagHelper.IsFlagSet("", "")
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

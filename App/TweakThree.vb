' Exposes one on/off tweak read with RegistryFlagHelper.IsZeroValueMatch and written with
' SetZeroFlag. Both calls get True as their leading argument and the same key and value arguments,
' so reads and writes stay paired. Each accessor sets RegistryTweakBase._baseKey to CurrentUser
' before the call.
Imports Interfaces

Public Class TweakThree
	Inherits RegistryTweakBase
	Implements IBooleanTweaker

	Public ReadOnly Property Title$ Implements IBooleanTweaker.Name
		Get
			Return Localizator.SG.Tr("Disable transform to menu in search panel", 2576)
		End Get
	End Property

	Public Property Enabled As Boolean Implements IBooleanTweaker.Value
		Get
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			Return RegistryTweakBase.RegistryFlagHelper.IsZeroValueMatch(True, "", "")
		End Get
		Set(ByVal value As Boolean)
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			RegistryTweakBase.RegistryFlagHelper.SetZeroFlag(True, "", "", value)
		End Set
	End Property

	Public ReadOnly Property Description() As String Implements IBooleanTweaker.Description
		Get
			Return Nothing
		End Get
	End Property
End Class

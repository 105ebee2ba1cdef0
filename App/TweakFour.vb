' Exposes one on/off tweak whose state is checked with RegistryStringHelper.IsStringValueEqual and
' written with SetStringValue, which receives the requested state as its last argument. Both
' accessors point RegistryTweakBase._baseKey at CurrentUser first, because every tweak assigns
' that field.
Imports Interfaces

Public Class TweakFour
	Inherits RegistryTweakBase
	Implements IBooleanTweaker

	Public ReadOnly Property Title$ Implements IBooleanTweaker.Name
		Get
			Return Localizator.SG.Tr("Disable picture password", 2256)
		End Get
	End Property

	Public Property Enabled As Boolean Implements IBooleanTweaker.Value
		Get
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			Return RegistryTweakBase.RegistryStringHelper.IsStringValueEqual("", "", "")
		End Get
		Set(ByVal value As Boolean)
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			RegistryTweakBase.RegistryStringHelper.SetStringValue("", "", "", value)
		End Set
	End Property

	Public ReadOnly Property Description() As String Implements IBooleanTweaker.Description
		Get
			Return Nothing
		End Get
	End Property
End Class

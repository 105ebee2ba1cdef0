' Exposes one on/off tweak, marked with the VistaOnly attribute, that stores its state as a
' current-user flag through RegistryFlagHelper.IsFlagSet and SetFlag. Each accessor assigns
' CurrentUser to RegistryTweakBase._baseKey first, since every tweak sets that field before it
' reads or writes.
Imports Interfaces

<VistaOnly()>
Public Class VistaTweakFour
	Inherits RegistryTweakBase
	Implements IBooleanTweaker

	Public ReadOnly Property Title$ Implements IBooleanTweaker.Name
		Get
			Return Localizator.SG.Tr("Enable visual elements on login screen", 2255)
		End Get
	End Property

	Public ReadOnly Property Description() As String Implements IBooleanTweaker.Description
		Get
			Return Nothing
		End Get
	End Property

	Public Property Enabled() As Boolean Implements IBooleanTweaker.Value
		Get
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			Return RegistryTweakBase.RegistryFlagHelper.IsFlagSet("", "")
		End Get
		Set(ByVal Enable As Boolean)
			RegistryTweakBase._baseKey = Microsoft.Win32.Registry.CurrentUser
			RegistryTweakBase.RegistryFlagHelper.SetFlag("", "", Enable)
		End Set
	End Property
End Class

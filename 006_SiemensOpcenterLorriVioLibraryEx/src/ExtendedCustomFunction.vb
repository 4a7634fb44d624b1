' Gives a custom function an extended API that wraps the same API its base class receives.
Imports RnD.API
Imports RnD.Model

Public Class ExtendedCustomFunction
	Inherits AdvancedCustomFunction

	Private ReadOnly mExtendedApi As IExtendedAPI

	Public Sub New(aApi As IAPI)
		MyBase.New(aApi)
		' Created once here, so API always returns this same instance.
		mExtendedApi = New ExtendedAPI(aApi)
	End Sub

	Public ReadOnly Property API As IExtendedAPI
		Get
			Return mExtendedApi
		End Get
	End Property

End Class

Imports RnD.Common.Enums
Namespace Authorization
	Public Class ObjectAuthorization

#Region "Properties"
		Public Property Id As String
		Public Property AuthorizationResult As AuthorizationResult
		Public Property AuthorizationResultMessage As String
#End Region

#Region "Overrides"
		Public ReadOnly Property IsAuthorized As Boolean
			Get
				' Success and NoObject (an object not stored yet, which is being created) both grant
				' access; every other result, including any result added later, counts as not authorized.
				Return AuthorizationResult = AuthorizationResult.Success OrElse AuthorizationResult = AuthorizationResult.NoObject
			End Get
		End Property
#End Region

	End Class
End Namespace

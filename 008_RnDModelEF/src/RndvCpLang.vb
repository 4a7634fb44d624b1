' Holds the short description of one CP in one language. CP and LANG_ID together form the key.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

Public Class RndvCpLang
	Inherits BaseEntity
	Implements IEntity

	Public Sub New()


	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	<Attributes.EntityKey(1)>
	Public Property CP As Decimal

	<Attributes.EntityKey(2)>
	Public Property LANG_ID As Decimal

	Public Property SHORT_DESC As String

End Class

' Holds one currency row, with its default flag, rounding setting and a Double conversion factor.
' The class has no logic.
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Class RndvCurrency
	Inherits BaseEntity
	Implements IEntity

	Public Sub New()


	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	<Attributes.EntityKey(1)>
	Public Property CURRENCY As String

	Public Property IS_DEFAULT As String

	<Attributes.EntityKey(3)>
	Public Property ROUNDING As String

	<Attributes.EntityKey(4)>
	Public Property CONVERSION As Double

End Class

' Maps one CP row with a filterable short description, plus the RndvEqMr and RndvMtMr rows that
' reference it.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

Public Class RndvCp
	Inherits BaseEntity
	Implements IEntity, IHasSequence


	''' <summary>
	''' Both navigation collections start as empty sets, so callers can enumerate or add to them on
	''' a new instance without a null check.
	''' </summary>
	Public Sub New()

		Me.RndvEqMr = New HashSet(Of RndvEqMr)
		Me.RndvMtMr = New HashSet(Of RndvMtMr)

	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	<Attributes.EntityKey(1)>
	Public Property CP As Decimal

	<Attributes.Filterable>
	Public Property SHORT_DESC As String

	Public Overridable Property RndvEqMr As ICollection(Of RndvEqMr)

	Public Overridable Property RndvMtMr As ICollection(Of RndvMtMr)

End Class

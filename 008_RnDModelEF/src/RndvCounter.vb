' Holds one counter definition keyed by its COUNTER name, with current, low, high and increment
' values and two text settings. The class only carries data.
Imports RnD.Common
Imports RnD.Common.Interfaces

Public Class RndvCounter
	Inherits BaseEntity
	Implements IEntity

	Public Sub New()
	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	<Attributes.EntityKey(1)>
	Public Property COUNTER As String

	Public Property CURR_CNT As Decimal

	Public Property LOW_CNT As Decimal

	Public Property HIGH_CNT As Decimal

	Public Property INCR_CNT As Decimal

	''' <summary>
	''' FIXED_LENGTH and CIRCULAR are plain strings, so callers must compare the stored text
	''' themselves.
	''' </summary>
	Public Property FIXED_LENGTH As String

	Public Property CIRCULAR As String

End Class

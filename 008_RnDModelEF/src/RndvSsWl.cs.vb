' Plain data record with a three-part key, ordered SS, ENTRY_ACTION, GK_ENTRY by the
' EntityKeyAttribute numbers, plus three extra values.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvSsWl
	Inherits BaseEntity
	Implements IEntity
	<EntityKeyAttribute(1)>
	Public Property SS() As Decimal

	<EntityKeyAttribute(2)>
	Public Property ENTRY_ACTION() As String

	<EntityKeyAttribute(3)>
	Public Property GK_ENTRY() As String
	''' <summary>
	''' Nullable Decimal, so unlike the Decimal SS this can hold no value.
	''' </summary>
	Public Property GK_VERSION() As Decimal?
	Public Property ENTRY_TP() As String
	Public Property USE_VALUE() As String

	#Region "ToString"
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
	#End Region
End Class

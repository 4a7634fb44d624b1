' Maps one access-rule row that ties a contact to IC, ICNODE, IINODE, UP and US values, with a
' link to its parent RndvContactIi. The access right follows the same pattern as RndvContactIcAc:
' text kept in AR_STR, typed access through AR.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Public Class RndvContactIiAc
	Inherits BaseEntity
	Implements IEntity

	Private _AR_STR As String

	Public Sub New()
	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	''' <summary>
	''' Six properties carry EntityKey positions 1 to 6, with IINODE at 4. A row is only fully
	''' identified when all six are set.
	''' </summary>
	<Attributes.EntityKey(1)>
	Public Property CONTACT As Decimal

	<Attributes.EntityKey(2)>
	Public Property IC As Decimal

	<Attributes.EntityKey(3)>
	Public Property ICNODE As Decimal

	<Attributes.EntityKey(4)>
	Public Property IINODE As Decimal

	<Attributes.EntityKey(5)>
	Public Property UP As Decimal

	<Attributes.EntityKey(6)>
	Public Property US As Decimal

	<Obsolete>
	Public Property AR_STR As String
		Get
			Return _AR_STR
		End Get
		Protected Set(ByVal value As String)
			_AR_STR = value
		End Set
	End Property

	''' <summary>
	''' Because AR_STR has a protected setter, outside code changes the right only here, and the
	''' value is stored as its description text.
	''' </summary>
	Public Property AR As AccessRight
		Get
			Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(ByVal value As AccessRight)
			AR_STR = value.GetDescription()
		End Set
	End Property

	Public Overridable Property RndvContactIi As RndvContactIi

End Class

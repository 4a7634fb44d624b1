' Maps the access right on one context row, keyed by CONTEXT alone. By implementing
' IAccessRightEntity, shared code can read UP, US and AccessRight through the interface without
' knowing this type.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Public Class RndvContextAc
	Inherits BaseEntity
	Implements IEntity, IAccessRightEntity

	Private _AR_STR As String

	Public Sub New()
	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	<Attributes.EntityKey(1)>
	Public Property CONTEXT As Decimal

	Public Property UP As Decimal Implements IAccessRightEntity.UP

	Public Property US As Decimal Implements IAccessRightEntity.US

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
	''' This is the interface member that generic access-right code uses. It converts to and from
	''' the AR_STR text on every call, so nothing is cached.
	''' </summary>
	Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
		Get
			Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(ByVal value As AccessRight)
			AR_STR = value.GetDescription()
		End Set
	End Property

	Public Overridable Property RndvContext As RndvContext

End Class

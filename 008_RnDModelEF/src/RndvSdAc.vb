' Access-right row for an SD, keyed by SD and the right itself. It stores the right as text in
' AR_STR and exposes it as the AccessRight enum. Each read or write of AccessRight converts
' between the two forms.
Imports System.ComponentModel.DataAnnotations

Imports System.Data.Entity

Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Linq.Expressions
Imports Helper = RnD.Common.Helper
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvSdAc
	Inherits BaseEntity
	Implements IEntity
	Implements IAccessRightEntity

	<EntityKey(1)>
	Public Property SD As Decimal

	Public Property UP As Decimal Implements IAccessRightEntity.UP
	Public Property US As Decimal Implements IAccessRightEntity.US

	''' <summary>
	''' AR_STR has a protected setter and is marked Obsolete, so outside code is steered to set the
	''' right through AccessRight.
	''' </summary>
	Private _AR_STR As String
	<Obsolete>
	Public Property AR_STR As String
		Get
			Return _AR_STR
		End Get
		Protected Set(value As String)
			_AR_STR = value
		End Set
	End Property

	<EntityKey(5)>
	Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
		Get
			' The getter parses the stored text with EdmFunctions.ConvertAccessRight. The setter
			' stores the enum's description, so a round trip holds only when ConvertAccessRight
			' accepts those descriptions.
			Return EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(value As AccessRight)
			AR_STR = value.GetDescription()
		End Set
	End Property

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	''' <summary>
	''' Overridable lets Entity Framework lazy-load the parent SD through a proxy.
	''' </summary>
	Public Overridable Property RndvSd() As RndvSd


End Class

' Maps the access right of one CY version and records changes to it in the RndvCyHs history table.
' It joins three roles that shared code reaches through interfaces: access-right data (UP, US,
' AccessRight), audit data (WHAT, WHAT_DESCRIPTION, TR_SEQ, EV_SEQ, EnableHistory) and an
' auditable-entity provider that returns the object itself.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

<Attributes.HistoryTable(GetType(RndvCyHs))>
Public Class RndvCyAc
	Inherits BaseEntity
	Implements IEntity, IAuditable, IHasAuditableEntity, IAccessRightEntity

	Private _AR_STR As String

	Public Sub New()

		' Every new instance opts into history tracking, so its changes go to RndvCyHs unless a
		' caller clears the flag.
		EnableHistory = True

	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	<Attributes.EntityKey(1)>
	Public Property CY As Decimal

	<Attributes.EntityKey(2)>
	Public Property VERSION As Decimal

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
	''' Like the other access-right rows, this converts through the AR_STR description text in both
	''' directions.
	''' </summary>
	Public Property AccessRight As AccessRight Implements IAccessRightEntity.AccessRight
		Get
			Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(ByVal value As AccessRight)
			AR_STR = value.GetDescription()
		End Set
	End Property


	Private Property mWHAT As String

	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return Me.mWHAT
		End Get
		Set(value As String)
			' Once the stored value equals the description of What.NotSet, later assignments are
			' ignored and WHAT stays at that value.
			If Me.mWHAT <> Global.RnD.Common.Enums.What.NotSet.GetDescription() Then
				Me.mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

	Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

	''' <summary>
	''' Returns Me, so IHasAuditableEntity users get this same object as the IAuditable that carries
	''' the audit fields.
	''' </summary>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property


	Public Overridable Property RndvCy As RndvCy

End Class

' Holds one audited property change for a CY version: the property name with its old and new
' values as text, plus the transaction and event sequence numbers. CY, VERSION, AU and AUSEQ
' together form the key, so one audit entry can hold several property rows that differ only by
' AUSEQ.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

Public Class RndvCyAuHsDetails
	Inherits BaseEntity
	Implements IEntity, IExtendedAuditEntity


	Public Sub New()


	End Sub

	Public Overloads Overrides Function toString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

	<Attributes.EntityKey(1)>
	Public Property CY As Decimal

	<Attributes.EntityKey(2)>
	Public Property VERSION As Decimal

	<Attributes.EntityKey(3)>
	Public Property AU As Decimal

	<Attributes.EntityKey(4)>
	Public Property AUSEQ As Decimal

	Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

	''' <summary>
	''' The brackets escape PROPERTY, a reserved word in Visual Basic, so it can be the member name
	''' that IExtendedAuditEntity requires.
	''' </summary>
	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]

	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

End Class

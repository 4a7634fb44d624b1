' Defines a header audit entity and a detail audit entity, keyed by the four fields RQ, LY,
' LY_VERSION and SEQ. The header type, RndvFmLyDetailsHs, records who acted, what was done, when,
' why, and the transaction and event sequence numbers. The detail type records one property name
' with its old and new text values. Both expose TR_SEQ and EV_SEQ through their interfaces and
' format themselves through RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFmLyDetailsHs
	Inherits BaseEntity
	Implements IEntity, IStandardAuditEntity

	''' <summary>
	''' The key has four parts, ordered 1 to 4 by EntityKey, and RndvFmLyDetailsHsDetails repeats
	''' the same four properties in the same order.
	''' </summary>
	<EntityKey(1)> Public Property RQ As Decimal
	<EntityKey(2)> Public Property LY As Decimal
	<EntityKey(3)> Public Property LY_VERSION As Decimal
	<EntityKey(4)> Public Property SEQ As Decimal

	Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
	Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
	Public Property WHAT As String Implements IStandardAuditEntity.WHAT
	Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
	Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
	Public Property WHY As String Implements IStandardAuditEntity.WHY
	Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
	Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
	''' <summary>
	''' Because LANG_ID is nullable, an entry may carry no language value at all.
	''' </summary>
	Public Property LANG_ID As System.Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

	Public Overrides Function ToString() As String
		' GetStringFunction receives the whole instance, so the returned text depends only on that
		' function.
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

Public Class RndvFmLyDetailsHsDetails
	Inherits BaseEntity
	Implements IEntity, IExtendedAuditEntity

	<EntityKey(1)> Public Property RQ As Decimal
	<EntityKey(2)> Public Property LY As Decimal
	<EntityKey(3)> Public Property LY_VERSION As Decimal
	<EntityKey(4)> Public Property SEQ As Decimal

	''' <summary>
	''' Apart from the key, TR_SEQ and EV_SEQ are the only fields this type shares with the header
	''' type.
	''' </summary>
	Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

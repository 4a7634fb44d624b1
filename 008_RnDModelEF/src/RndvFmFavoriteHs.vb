' Defines two audit-record entities. RndvFmFavoriteHs holds one entry per logged event: who, what,
' when and why, plus transaction and event sequence numbers. RndvFmFavoriteHsDetails holds
' per-property old and new values. The two types share the RQ and UNIQUE_ID key pair and the
' TR_SEQ and EV_SEQ fields. Each type hands its text form to RnDConnection.GetStringFunction.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFmFavoriteHs
	Inherits BaseEntity
	Implements IEntity, IStandardAuditEntity

	''' <summary>
	''' The EntityKey numbers put RQ first and UNIQUE_ID second in the two-part key, and the details
	''' class keeps that same order.
	''' </summary>
	<EntityKey(1)> Public Property RQ As Decimal
	<EntityKey(2)> Public Property UNIQUE_ID As Decimal

	Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
	Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
	Public Property WHAT As String Implements IStandardAuditEntity.WHAT
	Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
	''' <summary>
	''' DateTimeOffset stores the UTC offset along with the time, so entries logged under different
	''' offsets still order correctly.
	''' </summary>
	Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
	Public Property WHY As String Implements IStandardAuditEntity.WHY
	Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
	Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
	''' <summary>
	''' This is part of IStandardAuditEntity, so code that handles entries through that
	''' interface can read it. Nothing is allowed.
	''' </summary>
	Public Property LANG_ID As System.Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

Public Class RndvFmFavoriteHsDetails
	Inherits BaseEntity
	Implements IEntity, IExtendedAuditEntity

	<EntityKey(1)> Public Property RQ As Decimal
	<EntityKey(2)> Public Property UNIQUE_ID As Decimal

	Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
	''' <summary>
	''' The brackets are required because Property is a Visual Basic keyword.
	''' </summary>
	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

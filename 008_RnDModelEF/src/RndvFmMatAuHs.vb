' Defines a single audit entity with a four-part key: RQ, MAT, AU and AU_SEQ. Like the other
' history types, it implements IStandardAuditEntity with the who, what, when, why, sequence and
' details fields. This file has no companion type holding per-property old and new values.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes

Public Class RndvFmMatAuHs
	Inherits BaseEntity
	Implements IEntity, IStandardAuditEntity

	''' <summary>
	''' EntityKey numbers 1 to 4 set the key order as RQ, MAT, AU, then AU_SEQ.
	''' </summary>
	<EntityKey(1)> Public Property RQ As Decimal
	<EntityKey(2)> Public Property MAT As Decimal
	<EntityKey(3)> Public Property AU As Decimal
	<EntityKey(4)> Public Property AU_SEQ As Decimal

	Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
	Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
	Public Property WHAT As String Implements IStandardAuditEntity.WHAT
	Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
	Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
	Public Property WHY As String Implements IStandardAuditEntity.WHY
	Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
	Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
	Public Property LANG_ID As System.Nullable(Of Decimal) Implements IStandardAuditEntity.LANG_ID

	''' <summary>
	''' Rendering is left entirely to RnDConnection.GetStringFunction, which is given this instance.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
End Class

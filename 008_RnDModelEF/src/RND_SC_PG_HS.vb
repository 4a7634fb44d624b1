' Two audit entities share the composite key SC, PG, PGNODE and the TR_SEQ and EV_SEQ sequence
' fields. RndvScPgHs holds one header per logged event: who acted, what happened, when, why and
' free-text details. RndvScPgHsDetails holds the per-property part of an event as a property name
' with its old and new values. Both types build their text form through
' RnDConnection.GetStringFunction.
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes


Public Class RndvScPgHs
	Inherits BaseEntity
	Implements IEntity
	Implements IStandardAuditEntity

	''' <summary>
	''' The EntityKey ordinals 1 to 3 set the order of the composite key: SC, then PG, then PGNODE.
	''' </summary>
	<EntityKey(1)>
	Public Property SC As Decimal

	<EntityKey(2)>
	Public Property PG As Decimal

	<EntityKey(3)>
	Public Property PGNODE As Decimal

	Public Property WHO As Decimal Implements IStandardAuditEntity.WHO
	Public Property WHO_DESCRIPTION As String Implements IStandardAuditEntity.WHO_DESCRIPTION
	Public Property WHAT As String Implements IStandardAuditEntity.WHAT
	Public Property WHAT_DESCRIPTION As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
	''' <summary>
	''' DateTimeOffset keeps the UTC offset of the logged moment along with the date and time.
	''' </summary>
	Public Property LOGDATE As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
	Public Property WHY As String Implements IStandardAuditEntity.WHY
	Public Property TR_SEQ As Decimal Implements IStandardAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IStandardAuditEntity.EV_SEQ
	Public Property DETAILS As String Implements IStandardAuditEntity.DETAILS
	''' <summary>
	''' Nullable, so a header row can exist without a language.
	''' </summary>
	Public Property LANG_ID As Decimal? Implements IStandardAuditEntity.LANG_ID

	''' <summary>
	''' Text form comes from RnDConnection.GetStringFunction rather than from the fields of this
	''' class.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

Public Class RndvScPgHsDetails
	Inherits BaseEntity
	Implements IEntity
	Implements IExtendedAuditEntity

	<EntityKey(1)>
	Public Property SC As Decimal

	<EntityKey(2)>
	Public Property PG As Decimal

	<EntityKey(3)>
	Public Property PGNODE As Decimal

	Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ

	''' <summary>
	''' The name is bracketed because Property is a reserved word in Visual Basic.
	''' </summary>
	Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
	Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE

	Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE


	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

' Standard audit record for the entity keyed by ST and VERSION, the same key pair that RndvStAc
' uses; RndvStAc names this class in its HistoryTable attribute. Each row records who acted, what
' was done, when, why, free-text details and an optional language, along with the TR_SEQ and
' EV_SEQ numbers from IStandardAuditEntity.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvStHs
	Inherits BaseEntity
	Implements IEntity
	Implements IStandardAuditEntity
	<EntityKeyAttribute(1)>
	Public Property ST() As Decimal

	<EntityKeyAttribute(2)>
	Public Property VERSION() As Decimal
	Public Property WHO() As Decimal Implements IStandardAuditEntity.WHO
	Public Property WHO_DESCRIPTION() As String Implements IStandardAuditEntity.WHO_DESCRIPTION
	Public Property WHAT() As String Implements IStandardAuditEntity.WHAT
	Public Property WHAT_DESCRIPTION() As String Implements IStandardAuditEntity.WHAT_DESCRIPTION
	''' <summary>
	''' DateTimeOffset keeps the offset of the logged time together with the instant.
	''' </summary>
	Public Property LOGDATE() As DateTimeOffset Implements IStandardAuditEntity.LOGDATE
	Public Property WHY() As String Implements IStandardAuditEntity.WHY
	Public Property TR_SEQ() As Decimal Implements IStandardAuditEntity.TR_SEQ
	Public Property EV_SEQ() As Decimal Implements IStandardAuditEntity.EV_SEQ
	Public Property DETAILS() As String Implements IStandardAuditEntity.DETAILS
	''' <summary>
	''' Nullable, unlike the other numeric fields, so a row may carry no language.
	''' </summary>
	Public Property LANG_ID() As Decimal? Implements IStandardAuditEntity.LANG_ID

	#Region "ToString"
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
	#End Region
End Class 

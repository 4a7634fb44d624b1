' Defines two audit-history entities keyed by SC: RndvScHs carries one standard audit record (who,
' what, when, why, free-text details and an optional language), and RndvScHsDetails carries one
' changed property with its old and new text values. The two are linked only through SC plus the
' TR_SEQ and EV_SEQ sequence pair, which both classes expose through IAuditEntity.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvScHs
	Inherits BaseEntity
	Implements IEntity
	Implements Common.History.IStandardAuditEntity

#Region "properties"
	<EntityKey(1)>
	Public Property SC As Decimal

	Public Property WHO As Decimal Implements Common.History.IStandardAuditEntity.WHO
	Public Property WHO_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHO_DESCRIPTION
	Public Property WHAT As String Implements Common.History.IStandardAuditEntity.WHAT
	Public Property WHAT_DESCRIPTION As String Implements Common.History.IStandardAuditEntity.WHAT_DESCRIPTION
	Public Property LOGDATE As DateTimeOffset Implements Common.History.IStandardAuditEntity.LOGDATE
	Public Property WHY As String Implements Common.History.IStandardAuditEntity.WHY
	''' <summary>
	''' TR_SEQ and EV_SEQ implement IAuditEntity members although only IStandardAuditEntity is
	''' listed, which the language allows only because IStandardAuditEntity inherits IAuditEntity.
	''' </summary>
	Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
	Public Property DETAILS As String Implements Common.History.IStandardAuditEntity.DETAILS

	''' <summary>
	''' Nullable, so a record may carry no language.
	''' </summary>
	Public Property LANG_ID As Nullable(Of Decimal) Implements Common.History.IStandardAuditEntity.LANG_ID

#End Region 'properties

#Region "constructors"


#End Region 'constructors

#Region "functions"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region 'functions

End Class 'RndvScHs

Public Class RndvScHsDetails
	Inherits BaseEntity
	Implements IEntity
	Implements Common.History.IExtendedAuditEntity


#Region "properties"

	<EntityKey(1)>
	Public Property SC As Decimal
	Public Property TR_SEQ As Decimal Implements Common.History.IAuditEntity.TR_SEQ
	Public Property EV_SEQ As Decimal Implements Common.History.IAuditEntity.EV_SEQ
	''' <summary>
	''' Brackets escape PROPERTY, a VB keyword, so it can be used as the member name.
	''' </summary>
	Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.[PROPERTY]
	Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE
	Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

#End Region 'properties

#Region "constructors"


#End Region 'constructors

#Region "functions"

	Public Overrides Function ToString() As String

		Return RnDConnection.GetStringFunction(Me)

	End Function

#End Region 'functions

End Class 'RndvScHsDetails

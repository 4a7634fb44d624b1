' Detail row of an audit trail keyed by four values in EntityKeyAttribute order: ST, VERSION, AU
' and AUSEQ. Each row carries one changed property name with its old and new text, plus the TR_SEQ
' and EV_SEQ numbers required by IExtendedAuditEntity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvStAuHsDetails
	Inherits BaseEntity
	Implements IEntity
	Implements IExtendedAuditEntity


	<EntityKeyAttribute(1)>
	Public Property ST() As Decimal

	<EntityKeyAttribute(2)>
	Public Property VERSION() As Decimal

	<EntityKeyAttribute(3)>
	Public Property AU() As Decimal

	<EntityKeyAttribute(4)>
	Public Property AUSEQ() As Decimal

	Public Overloads Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ
	Public Overloads Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ
	''' <summary>
	''' Bracketed because Property is a Visual Basic keyword.
	''' </summary>
	Public Overloads Property [PROPERTY]() As String Implements IExtendedAuditEntity.[PROPERTY]
	Public Overloads Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
	Public Overloads Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE

	#Region "ToString"
	''' <summary>
	''' Formatting is left to RnDConnection.GetStringFunction, which receives this instance.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
	#End Region
End Class 

' Detail row of the audit trail for ST and VERSION, holding one property name with its old and new
' text. It also carries the TR_SEQ and EV_SEQ numbers of IExtendedAuditEntity. Unlike
' RndvStAuHsDetails, it has only a two-part key.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvStHsDetails
	Inherits BaseEntity
	Implements IEntity
	Implements IExtendedAuditEntity
	<EntityKeyAttribute(1)>
	Public Property ST() As Decimal

	<EntityKeyAttribute(2)>
	Public Property VERSION() As Decimal

	Public Overloads Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ
	Public Overloads Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ

	''' <summary>
	''' Brackets escape the Visual Basic keyword Property.
	''' </summary>
	Public Overloads Property [PROPERTY]() As String Implements IExtendedAuditEntity.[PROPERTY]
	Public Overloads Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
	Public Overloads Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE

	#Region "ToString"
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
	#End Region
End Class 

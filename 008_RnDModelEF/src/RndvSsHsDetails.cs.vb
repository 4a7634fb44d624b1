' Holds one detail record of an audit trail: the name of a changed property with its old and new
' text values. It also carries the TR_SEQ and EV_SEQ numbers that the IExtendedAuditEntity
' contract exposes.
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvSsHsDetails
	Inherits BaseEntity
	Implements IEntity
	Implements IExtendedAuditEntity

	<EntityKeyAttribute(1)>
	Public Property SS() As Decimal
	Public Overloads Property TR_SEQ() As Decimal Implements IExtendedAuditEntity.TR_SEQ
	Public Overloads Property EV_SEQ() As Decimal Implements IExtendedAuditEntity.EV_SEQ
	''' <summary>
	''' Brackets are needed because Property is a reserved word in Visual Basic.
	''' </summary>
	Public Overloads Property [PROPERTY]() As String Implements IExtendedAuditEntity.[PROPERTY]
	Public Overloads Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
	Public Overloads Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE

	#Region "ToString"
	''' <summary>
	''' Leaves formatting to RnDConnection.GetStringFunction, which receives this instance.
	''' </summary>
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
	#End Region
End Class

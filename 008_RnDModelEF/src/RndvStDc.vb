' Record that links the ST and VERSION key pair with the DC and DC_VERSION pair. It also stores
' the last comment, an optional assignment time and assigner, and navigation properties to the
' RndvSt and RndvDc entities.
Imports RnD.Common
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes

Public Class RndvStDc
	Inherits BaseEntity
	Implements IEntity
	Implements IEntityWithLastComment
	<EntityKeyAttribute(1)>
	Public Property ST() As Decimal

	<EntityKeyAttribute(2)>
	Public Property VERSION() As Decimal

	<EntityKeyAttribute(3)>
	Public Property DC() As Decimal

	<EntityKeyAttribute(4)>
	Public Property DC_VERSION() As Decimal
	Public Property LAST_COMMENT() As String Implements IEntityWithLastComment.LAST_COMMENT
	''' <summary>
	''' Both assignment fields are nullable, so a row can exist with neither of them set.
	''' </summary>
	Public Property ASSIGN_DATE() As DateTimeOffset?
	Public Property ASSIGN_BY() As Decimal?

	''' <summary>
	''' Overridable lets a derived type override these references.
	''' </summary>
	Public Overridable Property RndvSt() As RndvSt
	Public Overridable Property RndvDc() As RndvDc

	#Region "ToString"
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
	#End Region
End Class 

' Record that implements both the audit contract and an access-right contract. Its HistoryTable
' attribute names RndvStHs, which has the same ST and VERSION properties as this class's two key
' properties. The access right is stored as text in AR_STR and converted on each read and write of
' AccessRight. WHAT accepts new values only until it holds the description of What.New, and
' AuditableEntity returns this same instance as its IAuditable view.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvStHs))>
Public Class RndvStAc
	Inherits BaseEntity
	Implements IEntity
	Implements IAuditable
	Implements IHasAuditableEntity
	Implements IAccessRightEntity
	<EntityKeyAttribute(1)>
	Public Property ST() As Decimal

	<EntityKeyAttribute(2)>
	Public Property VERSION() As Decimal
	Public Overloads Property UP() As Decimal Implements IAccessRightEntity.UP
	Public Overloads Property US() As Decimal Implements IAccessRightEntity.US

	Private _AR_STR As String
	''' <summary>
	''' The setter is Protected, so outside code changes this text only through the AccessRight
	''' setter.
	''' </summary>
	<Obsolete>
	Public Overloads Property AR_STR() As String
		Get
			Return _AR_STR
		End Get
		Protected Set(value As String)
			_AR_STR = value
		End Set
	End Property

	Public Overloads Property AccessRight() As AccessRight Implements IAccessRightEntity.AccessRight
		Get
			Return AR_STR.ConvertAccessRight()
		End Get
		Set
			AR_STR = value.GetDescription()
		End Set
	End Property

	Private Property mWHAT() As String
	Public Overloads Property WHAT() As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set
			' Once WHAT holds What.New's description, later assignments are ignored, so a record
			' first marked New keeps that mark even if it is later set to another value.
			If mWHAT <> RnD.Common.Enums.What.[New].GetDescription() Then
				mWHAT = value
			End If
		End Set
	End Property
	Public Overloads Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
	Public Overloads Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
	Public Overloads Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' History is on by default and stays on unless a caller sets this to False.
	''' </summary>
	Public Overloads Property EnableHistory() As Boolean = True Implements IAuditable.EnableHistory

	Public Overloads ReadOnly Property AuditableEntity() As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	#Region "ToString"
	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function
	#End Region
End Class 

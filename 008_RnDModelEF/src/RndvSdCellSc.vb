' Cell entry of an SD keyed by SD, CSNODE, TPNODE and SEQ. It optionally points to an SC and an
' LO, and copies the LO's descriptions and start and end dates. The entity is auditable and its
' history goes to RndvSdHs. AuditableEntity returns the entity itself, so audit code reads WHAT,
' TR_SEQ and EV_SEQ directly from here.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Helper
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations


<HistoryTable(GetType(RndvSdHs))>
Public Class RndvSdCellSc
	Inherits BaseEntity
	Implements IEntity
	Implements IHasAuditableEntity
	Implements IAuditable


	<EntityKey(1)>
	Public Property SD As Decimal

	<EntityKey(2)>
	Public Property CSNODE As Decimal

	<EntityKey(3)>
	Public Property TPNODE As Decimal

	<EntityKey(4)>
	Public Property SEQ As Decimal

	''' <summary>
	''' SC and LO are nullable, so a cell can exist with neither one set.
	''' </summary>
	Public Property SC As Decimal?

	Public Property LO As Decimal?

	Public Property LO_SHORT_DESC As String

	Public Property LO_DESCRIPTION As String

	Public Property LO_START_DATE As DateTimeOffset?

	Public Property LO_END_DATE As DateTimeOffset?

	Private Property mWHAT As String
	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Once WHAT holds the RecordSaved description it can't be changed. For example,
			' setting "A", then RecordSaved, then "B" leaves WHAT at RecordSaved.
			If Not mWHAT = Global.RnD.Common.Enums.What.RecordSaved.GetDescription Then
				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' History is recorded unless a caller sets this to False.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property


	''' <summary>
	''' Overridable allows Entity Framework to lazy-load the related SC.
	''' </summary>
	Public Overridable Property RndvSc() As RndvSc

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

' Entry of an SD keyed by SD, CSNODE and CS. It holds the CS's short description, description and
' an optional T0_DATE. The entity is auditable and writes its history to RndvSdHs, as the cell
' entity does. The WHAT guard makes a saved state final.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Helper
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations


<HistoryTable(GetType(RndvSdHs))>
Public Class RndvSdCs
	Inherits BaseEntity
	Implements IEntity
	Implements IHasAuditableEntity
	Implements IAuditable


	<EntityKey(1)>
	Public Property SD As Decimal

	<EntityKey(2)>
	Public Property CSNODE As Decimal

	<EntityKey(3)>
	Public Property CS As Decimal

	Public Property CS_SHORT_DESC As String

	Public Property DESCRIPTION As String

	Public Property T0_DATE As DateTimeOffset?

	Private Property mWHAT As String
	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' The setter ignores new values after the RecordSaved description is stored. This
			' keeps later assignments in the same flow from overwriting the saved marker.
			If Not mWHAT = Global.RnD.Common.Enums.What.RecordSaved.GetDescription Then
				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' History is recorded by default; set this to False to skip it for this instance.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	''' <summary>
	''' Returning Me makes the entity its own audit target.
	''' </summary>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property


	''' <summary>
	''' Overridable navigation to the related CS, open to lazy loading by Entity Framework.
	''' </summary>
	Public Overridable Property RndvCs() As RndvCs

	Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

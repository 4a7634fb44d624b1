' Maps one price of a material, identified by request, material id and three pricing keys, with
' the audit state that the history classes RndvFmMatPriceHs and RndvFmMatPriceHsDetails are tied
' to. HistoryKeyMapping pairs the parent material's UNIQUE_ID with this entity's MAT_UNIQUE_ID.
' The log flag is stored as a string and exposed as a NullableBool, and WHAT stays fixed after a
' virtual delete, as in the material entity.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' MAT_PRICE: lists the price of a material.
''' Every material can have one than one price based on different billing criteria.
''' </summary>
<HistoryTable(GetType(RndvFmMatPriceHs))>
<HistoryDetails(GetType(RndvFmMatPriceHsDetails))>
<HistoryKeyMapping(GetType(RndvFmMat), "UNIQUE_ID", "MAT_UNIQUE_ID")>
Public Class RndvFmMatPrice
	Inherits BaseEntity
	Implements IEventRules
	Implements RnD.Common.IEntity
	Implements IAuditable, IHasAuditableEntity

	Private _LOG_HS_STR As String

	''' <summary>
	''' Has no child collections, so nothing needs creating here.
	''' </summary>
	Public Sub New()

	End Sub

	''' <summary>
	''' Handle by Private Key
	''' </summary>
	<EntityKey(1)>
	Public Property RQ As Decimal
	''' <summary>
	''' The five key parts together identify one price, so a material can hold several prices that
	''' differ in PC, LO or PC_TYPE_ID.
	''' </summary>
	<EntityKey(2)>
	Public Property MAT_UNIQUE_ID As Decimal
	<EntityKey(3)>
	Public Property PC As Decimal
	<EntityKey(4)>
	Public Property LO As Decimal
	<EntityKey(5)>
	Public Property PC_TYPE_ID As Decimal
	''' <summary>
	''' Nullable, so an absent price stays Nothing rather than becoming zero.
	''' </summary>
	Public Property PRICE As Double?

	<IgnoreTrack>
	Public Property CONTRIBUTED_PRICE As Double?
	<IgnoreTrack>
	Public Property ROLLEDUP_PRICE As Double?

	<Obsolete>
	Public Property LOG_HS_STR As String
		Get
			Return _LOG_HS_STR
		End Get
		Protected Set(value As String)
			_LOG_HS_STR = value
		End Set
	End Property
	''' <summary>
	''' Converts LOG_HS_STR on each read and writes the enum's description back on each write.
	''' </summary>
	Public Property LOG_HS As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
		End Get
		Set(value As NullableBool)
			LOG_HS_STR = value.GetDescription()
		End Set
	End Property

	Private Property mWHAT As String

	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' A value equal to the VirtualEntityDeleted description is never replaced through this
			' setter.
			If mWHAT <> Global.RnD.Common.Enums.What.VirtualEntityDeleted.GetDescription() Then
				mWHAT = value
			End If
		End Set
	End Property

#Region "Virtual attributes"
	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

	Public Shadows ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overridable Property RndvFmMat As RndvFmMat
#Region "Extensions"

#End Region

	''' <summary>
	''' Returns a string formatted as 'MAT_UNIQUE_ID.PC.LO.PC_TYPE_ID'
	''' </summary>
	Public Overrides Function ToString() As String
		' Formatting is left to RnDConnection.GetStringFunction.
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

' Maps one material row of a request, keyed by RQ and UNIQUE_ID, with its quantities, yes/no flags
' and child collections, and carries the audit state that the history classes RndvFmMatHs and
' RndvFmMatHsDetails are tied to. Each flag is stored as a string in an obsolete backing property
' and exposed as a NullableBool that converts on every get and set. The WHAT audit marker cannot
' be changed through its setter once it holds the virtual-deleted value.
Imports System.Linq.Expressions
Imports System.Runtime.CompilerServices
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' MATERIALS - store info about the material
''' </summary>
<HistoryTable(GetType(RndvFmMatHs))>
<HistoryDetails(GetType(RndvFmMatHsDetails))>
Public Class RndvFmMat
	Inherits BaseEntity
	Implements IEventRules
	Implements RnD.Common.IEntity
	Implements IAuditable, IHasAuditableEntity, IHasSequence

	''' <summary>
	''' Raw string storage for the four flag pairs below; only the obsolete *_STR properties read
	''' and write these fields.
	''' </summary>
	Private _IS_MAKEUP_STR As String
	Private _IS_PINNED_STR As String
	Private _ITEM_CHANGED_STR As String
	Private _LOG_HS_STR As String

	''' <summary>
	''' Starts every navigation collection as an empty HashSet, so code can add children to a new
	''' material without a null check.
	''' </summary>
	Public Sub New()
		Me.RndvFmPs = New HashSet(Of RndvFmPs)
		Me.RndvFmCPs = New HashSet(Of RndvFmCPs)
		Me.RndvFmMatAu = New HashSet(Of RndvFmMatAu)
		Me.RndvFmMatPrice = New HashSet(Of RndvFmMatPrice)
		Me.RndvFmComp = New HashSet(Of RndvFmComp)
		Me.RndvFmRolledupComp = New HashSet(Of RndvFmRolledupComp)
	End Sub

	''' <summary>
	''' Handle by Private Key
	''' </summary>
	<EntityKey(1)>
	Public Property RQ As Decimal

	''' <summary>
	''' Handle by Private Key
	''' </summary>
	<EntityKey(2)>
	Public Property UNIQUE_ID As Decimal
	Public Property ORDER As Decimal
	Public Property PARENT As Decimal
	Public Property LEVEL As Decimal
	Public Property SP As Decimal
	Public Property SP_VERSION As Decimal
	Public Property MATERIAL_VALUE As String
	Public Property DESCRIPTION As String
	Public Property QUANTITY As Double
	<IgnoreTrack>
	Public Property RESCALED_QTY As Double
	<IgnoreTrack>
	Public Property RELATIVE_QTY As Double
	<IgnoreTrack>
	Public Property ROLLEDUP_QTY As Double
	Public Property UNIT As String

	''' <summary>
	''' The string form is the one that actually holds the flag; its setter is protected, so outside
	''' code changes the flag through IS_MAKEUP instead.
	''' </summary>
	<Obsolete>
	Public Property IS_MAKEUP_STR As String
		Get
			Return _IS_MAKEUP_STR
		End Get
		Protected Set(value As String)
			_IS_MAKEUP_STR = value
		End Set
	End Property
	''' <summary>
	''' Parses IS_MAKEUP_STR through EdmFunctions on every read and writes the enum's description
	''' back as the string on every write, so the two properties never hold separate values.
	''' </summary>
	Public Property IS_MAKEUP As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(IS_MAKEUP_STR)
		End Get
		Set(value As NullableBool)
			IS_MAKEUP_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property IS_PINNED_STR As String
		Get
			Return _IS_PINNED_STR
		End Get
		Protected Set(value As String)
			_IS_PINNED_STR = value
		End Set
	End Property
	''' <summary>
	''' Same string-backed conversion as IS_MAKEUP, applied to IS_PINNED_STR.
	''' </summary>
	Public Property IS_PINNED As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(IS_PINNED_STR)
		End Get
		Set(value As NullableBool)
			IS_PINNED_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete>
	Public Property ITEM_CHANGED_STR As String
		Get
			Return _ITEM_CHANGED_STR
		End Get
		Protected Set(value As String)
			_ITEM_CHANGED_STR = value
		End Set
	End Property
	''' <summary>
	''' Same string-backed conversion as IS_MAKEUP, applied to ITEM_CHANGED_STR.
	''' </summary>
	Public Property ITEM_CHANGED As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(ITEM_CHANGED_STR)
		End Get
		Set(value As NullableBool)
			ITEM_CHANGED_STR = value.GetDescription()
		End Set
	End Property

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
	''' Same string-backed conversion as IS_MAKEUP, applied to LOG_HS_STR.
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
			' Once WHAT holds the VirtualEntityDeleted description, later assignments are silently
			' dropped, so a later status cannot overwrite the deleted marker; only code writing
			' mWHAT directly can change it.
			If mWHAT <> Global.RnD.Common.Enums.What.VirtualEntityDeleted.GetDescription() Then
				mWHAT = value
			End If
		End Set
	End Property

#Region "Virtual attributes"
	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

	''' <summary>
	''' Defaults to True for each new instance.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

	''' <summary>
	''' Returns the entity itself as its auditable part; because it is declared Shadows, which
	''' member runs depends on the static type of the reference used.
	''' </summary>
	Public Shadows ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property


	Public Overridable Property RndvRq As RndvRq
	Public Overridable Property RndvFmPs As ICollection(Of RndvFmPs)
	Public Overridable Property RndvFmCPs As ICollection(Of RndvFmCPs)
	Public Overridable Property RndvFmMatAu As ICollection(Of RndvFmMatAu)
	Public Overridable Property RndvFmMatPrice As ICollection(Of RndvFmMatPrice)
	Public Overridable Property RndvFmComp As ICollection(Of RndvFmComp)
	Public Overridable Property RndvFmRolledupComp As ICollection(Of RndvFmRolledupComp)

#Region "Extensions"

#End Region

	''' <summary>
	''' Returns a string for the Unique ID
	''' </summary>
	''' <returns>String containing 1 Unique ID</returns>
	Public Overrides Function ToString() As String
		' Formatting is delegated to RnDConnection.GetStringFunction rather than built here.
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

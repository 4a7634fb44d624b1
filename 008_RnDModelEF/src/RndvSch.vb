' Defines an entity class for a record keyed by SCH. It carries localizable texts, lifecycle and
' audit fields, enum-typed flags, and child collections for access-right, language and attribute
' rows. SHORT_DESC and DESCRIPTION read and write their *_MAIN columns until a language delegate
' is attached. After that, writes go to the delegate and reads come from the *_COMPUTED copies.
' The flags ACTIVE, ALLOW_MODIFY, LOG_HS and AR are kept as text in *_STR properties and converted
' on every read and write. Audit state is exposed through the auditable interfaces, and the entity
' returns itself as its own auditable entity.
Imports RnD.Common

<RnD.Model.EF.Attributes.ObjectType(Common.Enums.ObjectType.Scheduler, 50)>
<RnD.Model.EF.Attributes.HistoryTable(GetType(RndvSchHs))>
<RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvSchHsDetails))>
Public Class RndvSch
	Inherits BaseEntity : Implements Common.Interfaces.IEventRules,
								   Common.Interfaces.IEntityWithAccessRights,
								   Common.Interfaces.IHasLanguageEntity,
								   Common.Interfaces.IEntityWithLifecycle,
								   RnD.Common.History.IAuditable,
								   Common.Interfaces.IHasAuditableEntity,
								   Common.Interfaces.IDeactivatableEntity,
								   Common.Interfaces.IHasSequence,
								   Common.Interfaces.IStatusChangingEntity

	''' <summary>
	''' Backing list for LifeCycleEvaluationPath. It stays Nothing until the property is first read.
	''' </summary>
	Private mLifeCycleEvaluationPath As List(Of Nullable(Of Decimal))
	''' <summary>
	''' Backing field for the language delegate. While it is not Nothing, SHORT_DESC and DESCRIPTION
	''' route writes to the delegate instead of the *_MAIN columns.
	''' </summary>
	Private _AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance

	''' <summary>
	''' Creates the three child collections so rows can be added to a new instance at once, and
	''' turns history recording on by default.
	''' </summary>
	Public Sub New()
		mLifeCycleEvaluationPath = Nothing
		Me.EnableHistory = True
		RndvSchAc = New HashSet(Of RndvSchAc)
		RndvSchLang = New HashSet(Of RndvSchLang)
		RndvSchAu = New HashSet(Of RndvSchAu)
	End Sub

	#Region "Common.Interfaces.IEntityWithAccessRights Implementation"
	''' <summary>
	''' Private mapping onto AR, so reads and writes through the interface go through AR_STR and its
	''' text conversion.
	''' </summary>
	Private Property AccessRight As Common.Enums.AccessRight Implements Common.Interfaces.IEntityWithAccessRights.AccessRight
		Get
			Return AR
		End Get
		Set(ByVal value As Common.Enums.AccessRight)
			AR = value
		End Set
	End Property

	Private ReadOnly Property AccessRights As System.Collections.Generic.IEnumerable(Of Common.Interfaces.IAccessRightEntity) Implements Common.Interfaces.IEntityWithAccessRights.AccessRights
		Get
			' ToList builds a new list on each read, so adding to the result does not change
			' RndvSchAc.
			Return RndvSchAc.Cast(Of Common.Interfaces.IAccessRightEntity).ToList
		End Get
	End Property
	#End Region


	#Region "Common.Interfaces.IHasLanguageEntity Implementation"

	<RnD.Model.EF.Attributes.Filterable>
	<RnD.Model.EF.Attributes.IgnoreTrack>
	Public Property SHORT_DESC As String 'MAIN VALUE
		Get
			' With a delegate attached, the getter returns the last value assigned through this
			' property rather than the stored main column.
			If DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				Return SHORT_DESC_COMPUTED
			Else
				Return SHORT_DESC_MAIN
			End If
		End Get
		Set(value As String)
			' Blank input is normalised, e.g. "   " ends up as Nothing in SHORT_DESC_COMPUTED and,
			' without a delegate, in SHORT_DESC_MAIN.
			If String.IsNullOrWhiteSpace(value) Then value = Nothing
			If DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				' The delegate receives the SHORT_DESC metadata entry, the cleaned value and this
				' entity. Single throws unless exactly one localizable property named SHORT_DESC
				' is registered under "RndvSch".
				DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSch").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
			Else
				SHORT_DESC_MAIN = value
			End If
			' Written in both branches so a read straight after a write returns the new value in
			' either mode.
			SHORT_DESC_COMPUTED = value
		End Set
	End Property

	''' <summary>
	''' Same main/computed/delegate scheme as SHORT_DESC, using the DESCRIPTION metadata entry and
	''' the DESCRIPTION_* properties.
	''' </summary>
	<RnD.Model.EF.Attributes.Filterable>
	<RnD.Model.EF.Attributes.IgnoreTrack>
	Public Property DESCRIPTION As String 'MAIN VALUE
		Get
			If DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				Return DESCRIPTION_COMPUTED
			Else
				Return DESCRIPTION_MAIN
			End If
		End Get
		Set(value As String)
			If String.IsNullOrWhiteSpace(value) Then value = Nothing
			If DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				DirectCast(Me, RnD.Common.Interfaces.IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSch").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
			Else
				DESCRIPTION_MAIN = value
			End If
			DESCRIPTION_COMPUTED = value
		End Set
	End Property

	<RnD.Model.EF.Attributes.IgnoreSerialization()>
	Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate 'DELEGATE
		Get
			Return _AddLanguageInstanceDelegate
		End Get
		Set(value As Common.Interfaces.AddLanguageInstance)
			_AddLanguageInstanceDelegate = value
		End Set
	End Property

	''' <summary>
	''' Returns a new list of the language rows typed as ILanguageEntity. Adding to or removing from
	''' that list does not touch RndvSchLang.
	''' </summary>
	Friend ReadOnly Property LanguageView As System.Collections.Generic.ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView '1-n Relation
		Get
			Return RndvSchLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
		' A Nothing argument is ignored. Any object that is not an RndvSchLang makes DirectCast
		' throw InvalidCastException.
		If aLangEntity Is Nothing Then Exit Sub
		RndvSchLang.Add(DirectCast(aLangEntity, RndvSchLang))
	End Sub

	#End Region


	<RnD.Model.EF.Attributes.EntityKey(1)>
	Public Property SCH As Decimal

	Private _SHORT_DESC_COMPUTED As String
	''' <summary>
	''' Can only be set inside the class hierarchy. The SHORT_DESC setter writes it on every
	''' assignment so delegate-mode reads see the latest value.
	''' </summary>
	<Obsolete>
	Public Property SHORT_DESC_COMPUTED As String
		Get
			Return _SHORT_DESC_COMPUTED
		End Get
		Protected Set(value As String)
			_SHORT_DESC_COMPUTED = value
		End Set
	End Property

	Private _SHORT_DESC_MAIN As String
	''' <summary>
	''' Read and written by SHORT_DESC only while no language delegate is attached.
	''' </summary>
	<Obsolete>
	Public Property SHORT_DESC_MAIN As String
		Get
			Return _SHORT_DESC_MAIN
		End Get
		Protected Set(value As String)
			_SHORT_DESC_MAIN = value
		End Set
	End Property

	Private _DESCRIPTION_COMPUTED As String
	<Obsolete>
	Public Property DESCRIPTION_COMPUTED As String
		Get
			Return _DESCRIPTION_COMPUTED
		End Get
		Protected Set(value As String)
			_DESCRIPTION_COMPUTED = value
		End Set
	End Property

	Private _DESCRIPTION_MAIN As String
	<Obsolete>
	Public Property DESCRIPTION_MAIN As String
		Get
			Return _DESCRIPTION_MAIN
		End Get
		Protected Set(value As String)
			_DESCRIPTION_MAIN = value
		End Set
	End Property

	<RnD.Model.EF.Attributes.Filterable()>
	Public Property CREATION_DATE As Nullable(Of DateTimeOffset)

	<RnD.Model.EF.Attributes.Filterable()>
	Public Property CREATED_BY As Nullable(Of Decimal)

	Public Property SCHT As Decimal
	Public Property SCHT_VERSION As Decimal
	Public Property SCH_GROUP As Decimal? 'FK von RndvSchGroupLink, da MappingFehler beim Runtergensen von Datenmodell mit System.Nullable statt simplen ?, müssen FK-s mit Nullable gecastet werden

	Public Property LC As Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.LC
	Public Property LC_VERSION As Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.LC_VERSION
	Public Property SS As Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.SS

	<Obsolete>
	Private _ACTIVE_STR As String
	<Obsolete>
	Public Property ACTIVE_STR As String
		Get
			Return _ACTIVE_STR
		End Get
		Protected Set(value As String)
			_ACTIVE_STR = value
		End Set
	End Property

	''' <summary>
	''' Kept as text in ACTIVE_STR. The setter stores the enum's description and the getter converts
	''' it back through ConvertNullableBool, so a value survives a round trip only if those two
	''' agree.
	''' </summary>
	Public Property ACTIVE As Common.Enums.NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
		Get
			Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
		End Get
		Set(value As Common.Enums.NullableBool)
			ACTIVE_STR = Common.Enums.EnumExtensions.GetDescription(value)
		End Set
	End Property

	Private _ALLOW_MODIFY_STR As String
	<Obsolete>
	Public Property ALLOW_MODIFY_STR As String
		Get
			Return _ALLOW_MODIFY_STR
		End Get
		Protected Set(value As String)
			_ALLOW_MODIFY_STR = value
		End Set
	End Property

	''' <summary>
	''' Same text round trip as ACTIVE, through ALLOW_MODIFY_STR and ConvertAllowModify.
	''' </summary>
	Public Property ALLOW_MODIFY As Common.Enums.AllowModify Implements Common.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
		Get
			Return RnD.Model.EF.Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
		End Get
		Set(value As Common.Enums.AllowModify)
			ALLOW_MODIFY_STR = Common.Enums.EnumExtensions.GetDescription(value)
		End Set
	End Property

	Private _LOG_HS_STR As String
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
	''' Same text round trip through LOG_HS_STR. Unlike ACTIVE, it is not bound to any interface
	''' member.
	''' </summary>
	Public Property LOG_HS As Common.Enums.NullableBool
		Get
			Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
		End Get
		Set(value As Common.Enums.NullableBool)
			LOG_HS_STR = Common.Enums.EnumExtensions.GetDescription(value)
		End Set
	End Property

	<Obsolete>
	Private _AR_STR As String
	<Obsolete>
	Public Property AR_STR As String
		Get
			Return _AR_STR
		End Get
		Protected Set(value As String)
			_AR_STR = value
		End Set
	End Property

	''' <summary>
	''' Same text round trip through AR_STR and ConvertAccessRight. The interface AccessRight
	''' property reads and writes this one.
	''' </summary>
	Public Property AR As Common.Enums.AccessRight
		Get
			Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(value As Common.Enums.AccessRight)
			AR_STR = Common.Enums.EnumExtensions.GetDescription(value)
		End Set
	End Property

	''' <summary>
	''' Created on first read, after which the same list is returned every time, so entries callers
	''' add stay on the entity.
	''' </summary>
	Friend ReadOnly Property LifeCycleEvaluationPath As System.Collections.Generic.List(Of Nullable(Of Decimal)) Implements Common.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
		Get
			If mLifeCycleEvaluationPath Is Nothing Then
				mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))
			End If
			Return mLifeCycleEvaluationPath
		End Get
	End Property

	Private Property mWHAT As String

	Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Once WHAT holds the DELETE description, later assignments are ignored. For example,
			' after DELETE is set, assigning another action leaves DELETE in place. Any other
			' current value, including Nothing, is replaced.
			If mWHAT <> Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.DELETE) Then
				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ

	Public Property EnableHistory As Boolean Implements RnD.Common.History.IAuditable.EnableHistory
	''' <summary>
	''' The entity audits itself, so callers of IHasAuditableEntity get this same instance.
	''' </summary>
	Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overrides Function ToString() As String
		' The display text comes from RnDConnection.GetStringFunction rather than from fields of
		' this class.
		Return RnDConnection.GetStringFunction(Me)
	End Function

	#Region "Navigation Properties"
	''' <summary>
	''' These access-right rows are also exposed as a copied, read-only list through AccessRights.
	''' </summary>
	<RnD.Model.EF.Attributes.AccessRightObject>
	Overridable Property RndvSchAc As ICollection(Of RndvSchAc)
	Overridable Property RndvSchLang As ICollection(Of RndvSchLang)
	''' <summary>
	''' Attribute-value rows. RndvSchAu has a matching RndvSch navigation property back to this
	''' class.
	''' </summary>
	Overridable Property RndvSchAu() As ICollection(Of RndvSchAu)

	Overridable Property RndvLc As RndvLc
	Overridable Property RndvSs As RndvSs

	Overridable Property RndvUs As RndvUs

	<RnD.Model.EF.Attributes.ConfigurationalObject>
	Overridable Property RndvScht As RndvScht

	Overridable Property RndvSchGroup As RndvSchGroup
	#End Region

End Class

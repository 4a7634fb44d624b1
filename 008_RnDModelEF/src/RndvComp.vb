' Holds one component record's columns and its related collections, and adds behaviour on top of
' the stored values. Both descriptions are read from and written to either a per-language path or
' main columns, depending on whether a language delegate is set. Several flags are stored as
' strings and exposed as typed values that convert on each get and set. Audit fields, including a
' WHAT value that stops changing once set to the alt marker, let the entity act as its own
' auditable record.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums.EdmFunctions
Imports RnD.Common.History
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData

''' <summary>
''' The attributes tie this type to an object-type code and to the RndvCompHs and RndvCompHsDetails
''' types used for its history rows.
''' </summary>
<ObjectTypeAttribute(ObjectType.Component, 7)>
<HistoryTable(GetType(RndvCompHs))>
<HistoryDetails(GetType(RndvCompHsDetails))>
Public Class RndvComp
	Inherits BaseEntity
	Implements IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IConfigurationalEntityWithVersioning, IDeactivatableEntity, ITransferableEntityWithVersioning, IHasSequence, IEntityWithEffectiveDates, IConfEntityWithNumericId, IStatusChangingEntity, IStatusChangingConfigurationEntity, IAssignableToWorkspace

	''' <summary>
	''' With a language delegate set, a read returns the computed copy; otherwise it returns the
	''' main column.
	''' </summary>
	Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
		Get
			If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				Return SHORT_DESC_COMPUTED
			Else
				Return SHORT_DESC_MAIN
			End If
		End Get
		Set(value As String)
			' Blank or whitespace input is stored as Nothing, so setting "   " clears the
			' description.
			If String.IsNullOrWhiteSpace(value) Then
				value = Nothing
			End If
			If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				' Single throws unless the metadata cache holds exactly one localizable property
				' named SHORT_DESC for RndvComp.
				DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvComp").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
			Else
				SHORT_DESC_MAIN = value
			End If
			' The computed copy is written on both paths, so a read after the write returns the
			' new value even if the delegate is attached later.
			SHORT_DESC_COMPUTED = value
		End Set
	End Property

	''' <summary>
	''' DESCRIPTION follows the same delegate routing and blank-to-Nothing rule as SHORT_DESC, keyed
	''' on the DESCRIPTION metadata entry.
	''' </summary>
	Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
		Get
			If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				Return DESCRIPTION_COMPUTED
			Else
				Return DESCRIPTION_MAIN
			End If
		End Get
		Set(value As String)
			If String.IsNullOrWhiteSpace(value) Then
				value = Nothing
			End If
			If DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate IsNot Nothing Then
				DirectCast(Me, IHasLanguageEntity).UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvComp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
			Else
				DESCRIPTION_MAIN = value
			End If
			DESCRIPTION_COMPUTED = value
		End Set
	End Property

	<IgnoreSerialization>
	Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

	''' <summary>
	''' A new list is built on each call, so adding to it does not change RndvCompLang; use
	''' AttachLanguageEntity instead.
	''' </summary>
	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
		Get
			Return RndvCompLang.Cast(Of ILanguageEntity).ToList
		End Get
	End Property

	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		' A null language entity is silently ignored.
		If aLangEntity IsNot Nothing Then
			RndvCompLang.Add(aLangEntity)
		End If
	End Sub

	' The CP column; ID is the same value under the name the interfaces use.
	Public Property CP As Decimal
	    Get
	        Return ID
	    End Get
	    Set(value As Decimal)
	        ID = value
	    End Set
	End Property
	''' <summary>
	''' The key attribute sits on ID, and CP reads and writes through it.
	''' </summary>
	<EntityKey(1)>
	Public Property ID As Decimal Implements IConfEntityWithNumericId.ID

	Property VERSION As Decimal Implements IConfEntityWithNumericId.VERSION

	<Obsolete> Public Property SHORT_DESC_COMPUTED As String
	<Obsolete> Public Property SHORT_DESC_MAIN As String
	<Obsolete> Public Property DESCRIPTION_COMPUTED As String
	<Obsolete> Public Property DESCRIPTION_MAIN As String

	'*** System attributes
	Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
	Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
	Public Property SS As Nullable(Of Decimal) Implements IStatusChangingEntity.SS

	'*** DEACTIVATING ATTRIBUTES
	<Obsolete> Public Property ACTIVE_STR As String
	''' <summary>
	''' The typed flag is marked to be left out of serialization, while ACTIVE_STR holds the stored
	''' value: a get parses the string, and a set writes the enum's description.
	''' </summary>
	<IgnoreSerialization>
	Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
		Get
			Return ConvertNullableBool(ACTIVE_STR)
		End Get
		Set(value As NullableBool)
			ACTIVE_STR = value.GetDescription()
		End Set
	End Property

	<Obsolete> Public Property ALLOW_MODIFY_STR As String
	''' <summary>
	''' ALLOW_MODIFY converts to and from ALLOW_MODIFY_STR in the same way.
	''' </summary>
	<IgnoreSerialization>
	Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
		Get
			Return ConvertAllowModify(ALLOW_MODIFY_STR)
		End Get
		Set(value As AllowModify)
			ALLOW_MODIFY_STR = value.GetDescription
		End Set
	End Property

	Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
	Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
	Public Property SOURCE_CP As Nullable(Of Decimal)
	Public Property SOURCE_VERSION As Nullable(Of Decimal)
	Public Property REC_CP As Nullable(Of Decimal)
	Public Property REC_VERSION As Nullable(Of Decimal)
	Public Property DECLARED As Boolean
	Public Property REC_FACTOR As Nullable(Of Decimal)

	'***** TRANSFERRED Object
	<Obsolete> Public Property TRANSFERRED_STR As String
	<IgnoreSerialization>
	Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
		Get
			Return ConvertNullableBool(TRANSFERRED_STR)
		End Get
		Set(value As NullableBool)
			TRANSFERRED_STR = value.GetDescription
		End Set
	End Property
	Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

	<Obsolete> Public Property LOG_HS_STR As String
	''' <summary>
	''' LOG_HS converts to and from LOG_HS_STR on every access, with no cached value.
	''' </summary>
	Public Property LOG_HS As NullableBool
		Get
			Return ConvertNullableBool(LOG_HS_STR)
		End Get
		Set(value As NullableBool)
			LOG_HS_STR = value.GetDescription
		End Set
	End Property

	Private mLifeCycleEvaluationPath As List(Of Nullable(Of Decimal)) = Nothing

	<IgnoreSerialization>
	Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Nullable(Of System.Decimal)) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
		Get
			' The list is created on first access and then reused, so entries added by callers
			' last for the life of the instance.
			If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Nullable(Of Decimal))
			Return mLifeCycleEvaluationPath
		End Get
	End Property

	Private Property mWHAT As String

	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Once WHAT holds the description of What.alt, later sets are ignored. For example,
			' setting alt and then another value leaves alt in place.
			If mWHAT <> Global.RnD.Common.Enums.What.alt.GetDescription Then
				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
	''' <summary>
	''' History is enabled by default for new instances.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			' The entity is its own auditable record.
			Return Me
		End Get
	End Property

	Public Overrides Function ToString() As String
		' Text conversion is delegated to RnDConnection.GetStringFunction.
		Return RnDConnection.GetStringFunction(Me)
	End Function
	''' <summary>
	''' The collections start empty, so AttachLanguageEntity and LanguageView work on a fresh
	''' instance without null checks. RndvSs and RndvLc are left as Nothing.
	''' </summary>
	Public Sub New()
		Me.RndvCompAu = New HashSet(Of RndvCompAu)
		Me.RndvCompLang = New HashSet(Of RndvCompLang)
		Me.RndvCompAl = New HashSet(Of RndvCompAl)
		Me.RndvCompSyn = New HashSet(Of RndvCompSyn)
		Me.RndvCompGr = New HashSet(Of RndvCompGr)
		Me.RndvCompFn = New HashSet(Of RndvCompFn)
		Me.RndvEnIiComp = New HashSet(Of RndvEnIiComp)
	End Sub

	Public Overridable Property RndvCompAu As ICollection(Of RndvCompAu)
	Public Overridable Property RndvCompLang As ICollection(Of RndvCompLang)
	Public Overridable Property RndvSs As RndvSs
	Public Overridable Property RndvLc As RndvLc
	Public Overridable Property RndvCompAl As ICollection(Of RndvCompAl)
	Public Overridable Property RndvCompSyn As ICollection(Of RndvCompSyn)
	Public Overridable Property RndvCompGr As ICollection(Of RndvCompGr)
	Public Overridable Property RndvCompFn As ICollection(Of RndvCompFn)
	Public Overridable Property RndvEnIiComp As ICollection(Of RndvEnIiComp)
End Class

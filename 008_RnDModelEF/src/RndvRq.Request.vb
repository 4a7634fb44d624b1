' Maps a request record to an entity class with its scalar columns, navigation collections and
' several interface contracts. The constructor fills every collection navigation with an empty
' HashSet, while single-valued navigations start as Nothing. Several columns are stored as text in
' a *_STR property and exposed as an enum that is converted on each get and set. RT_SHORT_DESC and
' DESCRIPTION run in one of two modes: when UpdateLanguageInstanceDelegate is attached, writes go
' through the delegate and reads return the COMPUTED copy; otherwise the MAIN copy is read and
' written. Two pairs of properties share one backing field each: RQ with UNIQUE_ID, and RQ_VALUE
' with SHORT_DESC.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports Z.EntityFramework.Extensions

''' <summary>
''' These attributes link the class to an object type and name the entity types used for its history
''' rows and history details.
''' </summary>
<ObjectType(RnD.Common.Enums.ObjectType.Request, 41)>
<HistoryTable(GetType(RndvRqHs))>
<HistoryDetails(GetType(RndvRqHsDetails))>
Public Class RndvRq
	Inherits BaseEntity
	Implements IEventRules
	Implements IUiSynchronizable
	Implements IEntityWithAccessRights
	Implements IHasLanguageEntity
	Implements IHasDescriptions
	Implements IHasParentLanguageEntity
	Implements IEntityWithLifecycle
	Implements IAuditable
	Implements IHasAuditableEntity
	Implements IEntityWithExecDates
	Implements IDeactivatableEntity
	Implements IHasSequence
	Implements IStatusChangingEntity
	Implements IAssignableToWorkspace
	Implements IEntityWithLastComment

	''' <summary>
	''' Only collection navigations are created here, so code can add children to a new request
	''' without null checks. References such as RndvRt, RndvLc and RndvSs remain Nothing until they
	''' are assigned.
	''' </summary>
	Public Sub New()
		Me.RndvRqSc = New HashSet(Of RndvRqSc)
		Me.RndvRqIc = New HashSet(Of RndvRqIc)
		Me.RndvRqAc = New HashSet(Of RndvRqAc)
		' ChildRequests and ParentRequests both hold RndvRqRq link entities, but they are separate
		' sets.
		ChildRequests = New HashSet(Of RndvRqRq)
		ParentRequests = New HashSet(Of RndvRqRq)
		Me.RndvRqAu = New HashSet(Of RndvRqAu)
		Me.RndvRqLo = New HashSet(Of RndvRqLo)
		Me.RndvRqPl = New HashSet(Of RndvRqPl)
		Me.RndvRqLang = New HashSet(Of RndvRqLang)
		Me.RndvRqIi = New HashSet(Of RndvRqIi)
		Me.RndvRqSp = New HashSet(Of RndvRqSp)
		Me.RndvFmMat = New HashSet(Of RndvFmMat)
		Me.RndvFmLy = New HashSet(Of RndvFmLy)
		Me.RndvFmLyDetails = New HashSet(Of RndvFmLyDetails)
		Me.RndvFmFavorite = New HashSet(Of RndvFmFavorite)
		Me.RndvFmComp = New HashSet(Of RndvFmComp)
		Me.RndvFmRolledupComp = New HashSet(Of RndvFmRolledupComp)
		Me.RndvRqIiPpsgRow = New HashSet(Of RndvRqIiPpsgRow)
	End Sub

#Region "Implementation of IEntityWithAccessRights"
	''' <summary>
	''' Assigned access right.
	''' </summary>
	Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
		Get
			' AR converts from AR_STR on every access, so this interface property reads and writes
			' the same text column.
			Return AR
		End Get
		Set(value As AccessRight)
			AR = value
		End Set
	End Property

	''' <summary>
	''' Access rights which are granted to the underlying entity.
	''' </summary>
	Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
		Get
			' ToList builds a new list, so adding to or removing from the result leaves RndvRqAc
			' unchanged.
			Return RndvRqAc.Cast(Of IAccessRightEntity)().ToList()
		End Get
	End Property
#End Region

	Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
		Get
			' Language lookups fall back to the request type held in RndvRt. The result is Nothing
			' when RndvRt is Nothing.
			Return Me.RndvRt
		End Get
	End Property

#Region "Implementation of IHasLanguageEntity"
	''' <summary>
	''' Definition of language properties, which cannot be used as filter keys.
	''' </summary>
	Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
		Get
			' The cache key is the runtime type name, so a derived type gets its own entry. The
			' dictionary argument is built on every call, even when an entry already exists. It
			' pairs RT_SHORT_DESC and DESCRIPTION on RndvRqLang with SHORT_DESC and DESCRIPTION on
			' RndvRtLang.
			Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From {
						{GetType(RndvRqLang).GetProperty("RT_SHORT_DESC"), GetType(RndvRtLang).GetProperty("SHORT_DESC")},
						{GetType(RndvRqLang).GetProperty("DESCRIPTION"), GetType(RndvRtLang).GetProperty("DESCRIPTION")}
			})
		End Get
	End Property

	<IgnoreTrack>
	<Filterable>
	Public Property RT_SHORT_DESC As String
		Get
			' With a delegate attached, the getter returns the last value written through this
			' property. Without one, it returns the stored MAIN value.
			If UpdateLanguageInstanceDelegate IsNot Nothing Then
				Return Me.RT_SHORT_DESC_COMPUTED
			Else
				Return Me.RT_SHORT_DESC_MAIN
			End If
		End Get
		Set(value As String)
			' Empty and whitespace-only input are both normalized to Nothing, so "  " and "" store
			' the same way.
			If String.IsNullOrWhiteSpace(value) Then
				value = Nothing
			End If
			If UpdateLanguageInstanceDelegate IsNot Nothing Then
				' The PropertyInfo is looked up under the fixed key "RndvRq". Single throws if
				' that list has no RT_SHORT_DESC entry or has more than one.
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRq").Single(Function(x) x.Name = "RT_SHORT_DESC"), value, Me)
			Else
				Me.RT_SHORT_DESC_MAIN = value
			End If
			' COMPUTED is written in both branches, so after a delegate is attached a read returns
			' the new value immediately. Without a delegate, MAIN and COMPUTED end up equal.
			Me.RT_SHORT_DESC_COMPUTED = value
		End Set
	End Property

	''' <summary>
	''' Uses the same two-mode pattern as RT_SHORT_DESC: whitespace becomes Nothing, the delegate or
	''' DESCRIPTION_MAIN receives the value, and DESCRIPTION_COMPUTED always receives it.
	''' </summary>
	Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
		Get
			If UpdateLanguageInstanceDelegate IsNot Nothing Then
				Return Me.DESCRIPTION_COMPUTED
			Else
				Return Me.DESCRIPTION_MAIN
			End If
		End Get
		Set(value As String)
			If String.IsNullOrWhiteSpace(value) Then
				value = Nothing
			End If
			If UpdateLanguageInstanceDelegate IsNot Nothing Then
				UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRq").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
			Else
				Me.DESCRIPTION_MAIN = value
			End If
			Me.DESCRIPTION_COMPUTED = value
		End Set
	End Property

	''' <summary>
	''' Backing field for UpdateLanguageInstanceDelegate. Whether it is Nothing decides which copy
	''' both localized properties read and write.
	''' </summary>
	Private _AddLanguageInstanceDelegate As AddLanguageInstance

	<IgnoreSerialization>
	Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
		Get
			Return _AddLanguageInstanceDelegate
		End Get
		Set(value As AddLanguageInstance)
			_AddLanguageInstanceDelegate = value
		End Set
	End Property

	''' <summary>
	''' All language instances in a flat list.
	''' </summary>
	Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
		Get
			' A fresh list is returned, so adding language rows to it does not attach them. Use
			' AttachLanguageEntity for that.
			Return Me.RndvRqLang.Cast(Of ILanguageEntity)().ToList()
		End Get
	End Property

	''' <summary>
	''' Attaches/adds a language entity to the object itself.
	''' </summary>
	''' <param name="aLangEntity">Language instance to attach.</param>
	Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
		' A Nothing argument is ignored. Any instance that is not an RndvRqLang makes DirectCast
		' throw InvalidCastException.
		If aLangEntity IsNot Nothing Then
			Me.RndvRqLang.Add(DirectCast(aLangEntity, RndvRqLang))
		End If
	End Sub
#End Region

	''' <summary>
	''' Shared by RQ and UNIQUE_ID. Setting RQ = 5 makes UNIQUE_ID return 5, and the reverse also
	''' holds.
	''' </summary>
	Private _RQ As Decimal

	Public Property RQ As Decimal
		Get
			Return _RQ
		End Get
		Set(value As Decimal)
			_RQ = value
		End Set
	End Property

	''' <summary>
	''' UNIQUE_ID carries the EntityKey attribute, so it is the key exposed through
	''' IEntityWithUniqueId, and it uses the same storage as RQ.
	''' </summary>
	<EntityKey(1)>
	Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
		Get
			Return _RQ
		End Get
		Set(value As Decimal)
			_RQ = value
		End Set
	End Property

	Public Property RT As Decimal?

	Public Property RT_VERSION As Decimal?

	<Filterable>
	Public Property RT_CL As String

	''' <summary>
	''' The COMPUTED and MAIN setters are Protected, so outside code changes these values only
	''' through DESCRIPTION or RT_SHORT_DESC.
	''' </summary>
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

	Public Property DESCR_DOC As String

	Public Property DESCR_DOC_VERSION As Decimal?

	<Filterable>
	Public Property SAMPLING_DATE As DateTimeOffset?

	<Filterable>
	Public Property CREATION_DATE As DateTimeOffset?

	<Filterable>
	Public Property CREATED_BY As Decimal?

	Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

	Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

	<Filterable>
	Public Property DUE_DATE As DateTimeOffset?

	<Filterable>
	Public Property PRIORITY As Decimal?

	<Filterable>
	Public Property LABEL_FORMAT As String

	<Filterable>
	Public Property DATE1 As DateTimeOffset?

	<Filterable>
	Public Property DATE2 As DateTimeOffset?

	<Filterable>
	Public Property DATE3 As DateTimeOffset?

	<Filterable>
	Public Property DATE4 As DateTimeOffset?

	<Filterable>
	Public Property DATE5 As DateTimeOffset?

	Public Property ALLOW_ANY_ST As String

	Private _ALLOW_ANY_IP_STR As String

	<Obsolete>
	Public Property ALLOW_ANY_IP_STR As String
		Get
			Return _ALLOW_ANY_IP_STR
		End Get
		Protected Set(value As String)
			_ALLOW_ANY_IP_STR = value
		End Set
	End Property

	''' <summary>
	''' The getter converts the stored text through EdmFunctions.ConvertNullableBool. The setter
	''' stores the enum's description text, so ALLOW_ANY_IP and ALLOW_ANY_IP_STR always stay in
	''' step. HAS_FORMULAWORKBENCH, LOG_HS and ACTIVE use the same pattern.
	''' </summary>
	Public Property ALLOW_ANY_IP As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
		End Get
		Set(value As NullableBool)
			ALLOW_ANY_IP_STR = EnumExtensions.GetDescription(value)
		End Set
	End Property

	Private _HAS_FORMULAWORKBENCH_STR As String

	<Obsolete>
	Public Property HAS_FORMULAWORKBENCH_STR As String
		Get
			Return _HAS_FORMULAWORKBENCH_STR
		End Get
		Protected Set(value As String)
			_HAS_FORMULAWORKBENCH_STR = value
		End Set
	End Property

	<Filterable>
	Public Property HAS_FORMULAWORKBENCH As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(HAS_FORMULAWORKBENCH_STR)
		End Get
		Set(value As NullableBool)
			HAS_FORMULAWORKBENCH_STR = EnumExtensions.GetDescription(value)
		End Set
	End Property

	Public Property ALLOW_NEW_SC As String

	<Filterable>
	Public Property RESPONSIBLE As Decimal?

	Public Property SC_COUNTER As Decimal?

	Public Property RQ_COUNTER As Decimal?

	Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

	Public Property RQ_CLASS As String

	Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

	Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

	Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

	<Filterable>
	Public Property CONTEXT As Decimal?

	<IgnoreTrack>
	Public Property HASH_SC As String

	''' <summary>
	''' Shared with SHORT_DESC, so setting RQ_VALUE = "A" makes SHORT_DESC return "A".
	''' </summary>
	Private _RQ_VALUE As String
	Public Property RQ_VALUE As String
	    Get
	        Return _RQ_VALUE
	    End Get
	    Set(value As String)
	        _RQ_VALUE = value
	    End Set
	End Property

	''' <summary>
	''' Unlike RT_SHORT_DESC, this property bypasses the language delegate and whitespace
	''' normalization and writes the shared field directly.
	''' </summary>
	<Filterable>
	Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
		Get
			Return _RQ_VALUE
		End Get
		Set(value As String)
			_RQ_VALUE = value
		End Set
	End Property

	Private _RT_SHORT_DESC_COMPUTED As String

	<Obsolete>
	Public Property RT_SHORT_DESC_COMPUTED As String
		Get
			Return _RT_SHORT_DESC_COMPUTED
		End Get
		Protected Set(value As String)
			_RT_SHORT_DESC_COMPUTED = value
		End Set
	End Property

	Private _RT_SHORT_DESC_MAIN As String

	<Obsolete>
	Public Property RT_SHORT_DESC_MAIN As String
		Get
			Return _RT_SHORT_DESC_MAIN
		End Get
		Protected Set(value As String)
			_RT_SHORT_DESC_MAIN = value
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

	Public Property LOG_HS As NullableBool
		Get
			Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
		End Get
		Set(value As NullableBool)
			LOG_HS_STR = EnumExtensions.GetDescription(value)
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
	''' Conversion here uses ConvertAllowModify rather than ConvertNullableBool. The text is still
	''' written through the enum's description.
	''' </summary>
	Public Property ALLOW_MODIFY As AllowModify Implements IStatusChangingEntity.ALLOW_MODIFY
		Get
			Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
		End Get
		Set(value As AllowModify)
			ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
		End Set
	End Property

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

	Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
		Get
			Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
		End Get
		Set(value As NullableBool)
			ACTIVE_STR = EnumExtensions.GetDescription(value)
		End Set
	End Property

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
	''' AR backs the private AccessRight interface property, so both go through AR_STR.
	''' </summary>
	Public Property AR As AccessRight
		Get
			Return EdmFunctions.ConvertAccessRight(AR_STR)
		End Get
		Set(value As AccessRight)
			AR_STR = EnumExtensions.GetDescription(value)
		End Set
	End Property

	''' <summary>
	''' Created lazily by the property below.
	''' </summary>
	Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

	Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
		Get
			' The list is created on first read, so the property never returns Nothing. Later
			' reads return the same instance, so additions by one caller are seen by all.
			If mLifeCycleEvaluationPath Is Nothing Then
				mLifeCycleEvaluationPath = New List(Of Decimal?)
			End If
			Return mLifeCycleEvaluationPath
		End Get
	End Property

	''' <summary>
	''' Backing store for WHAT, kept as a private auto-property.
	''' </summary>
	Private Property mWHAT As String

	Public Property WHAT As String Implements IAuditable.WHAT
		Get
			Return mWHAT
		End Get
		Set(value As String)
			' Once WHAT holds the ObjectCreated description, later assignments are ignored. For
			' example, setting ObjectCreated and then another value leaves ObjectCreated in place
			' for the life of this instance.
			If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What.ObjectCreated) Then
				mWHAT = value
			End If
		End Set
	End Property

	Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

	Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

	Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

	''' <summary>
	''' History is enabled by default for each new instance until a caller sets this to False.
	''' </summary>
	Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

	''' <summary>
	''' The entity returns itself as its own auditable entity.
	''' </summary>
	Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
		Get
			Return Me
		End Get
	End Property

	Public Overridable Property RndvSs As RndvSs

	Public Overridable Property RndvRqSc As ICollection(Of RndvRqSc)

	Public Overridable Property RndvLc As RndvLc

	''' <summary>
	''' RndvRt also serves as ParentView for language fallback.
	''' </summary>
	<ConfigurationalObject>
	Public Overridable Property RndvRt As RndvRt

	Public Overridable Property RndvRqIc As ICollection(Of RndvRqIc)

	''' <summary>
	''' RndvRqAc is the source that AccessRights casts and copies.
	''' </summary>
	<AccessRightObject>
	Public Overridable Property RndvRqAc As ICollection(Of RndvRqAc)

	Public Overridable Property RndvRtCl As RndvRtCl

	Public Overridable Property ChildRequests As ICollection(Of RndvRqRq)

	Public Overridable Property ParentRequests As ICollection(Of RndvRqRq)

	Public Overridable Property RndvRqAu As ICollection(Of RndvRqAu)

	Public Overridable Property RndvRqLo As ICollection(Of RndvRqLo)

	Public Overridable Property RndvRqPl As ICollection(Of RndvRqPl)

	Public Overridable Property RndvContext As RndvContext

	Public Overridable Property RndvRqLang As ICollection(Of RndvRqLang)

	Public Overridable Property RndvUs As RndvUs

	Public Overridable Property RndvRqIi As ICollection(Of RndvRqIi)

	Public Overridable Property RndvRqSp As ICollection(Of RndvRqSp)

	Public Overridable Property RndvFmMat As ICollection(Of RndvFmMat)

	Public Overridable Property RndvFmLy As ICollection(Of RndvFmLy)

	Public Overridable Property RndvFmLyDetails As ICollection(Of RndvFmLyDetails)

	Public Overridable Property RndvFmFavorite As ICollection(Of RndvFmFavorite)

	Public Overridable Property RndvFmComp As ICollection(Of RndvFmComp)

	Public Overridable Property RndvFmRolledupComp As ICollection(Of RndvFmRolledupComp)

	''' <summary>
	''' This is a single reference, unlike the surrounding collections, so the constructor leaves it
	''' as Nothing.
	''' </summary>
	Public Overridable Property RndvRqRndvFmBomHeader As RndvFmBomHeader

	Public Overridable Property RndvRqIiPpsgRow As ICollection(Of RndvRqIiPpsgRow)

	Public Overrides Function ToString() As String
		' Text conversion goes through RnDConnection.GetStringFunction, so its result depends on
		' that shared function rather than on the fields here.
		Return RnDConnection.GetStringFunction(Me)
	End Function

End Class

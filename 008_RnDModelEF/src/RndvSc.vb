' Partial Entity Framework entity class for one sample row, marked through attributes with its
' history table, history detail type and object type. Most columns are plain properties, but flag
' columns are stored as text in obsolete *_STR properties and exposed as enums that convert on
' every read and write. The two localizable texts switch between *_MAIN and *_COMPUTED storage
' depending on whether UpdateLanguageInstanceDelegate has been set. Language rows live in
' RndvScLang, and the parent view used for localization is RndvSt. WHAT stops accepting changes
' once it holds the Submit marker.
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.History
Imports RnD.Common.Enums
Imports RnD.Common

<HistoryTable(GetType(RndvScHs))>
<HistoryDetails(GetType(RndvScHsDetails))> _
<ObjectType(Global.RnD.Common.Enums.ObjectType.Sample, 48)> _
Partial Public Class RndvSc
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
   ''' Every collection navigation starts as an empty HashSet, so callers such as
   ''' AttachLanguageEntity can Add at once without a null check. Single-object navigations like
   ''' RndvSt, RndvSs or RndvUs are left as Nothing.
   ''' </summary>
   Public Sub New()
      Me.RndvScAu = New HashSet(Of RndvScAu)
      Me.RndvScLo = New HashSet(Of RndvScLo)
      Me.RndvRqSc = New HashSet(Of RndvRqSc)
      Me.RndvScPg = New HashSet(Of RndvScPg)
      RndvScIcs = New HashSet(Of RndvScIc)
      Me.RndvScAc = New HashSet(Of RndvScAc)
      Me.RndvSdCellSc = New HashSet(Of RndvSdCellSc)
      Me.RndvSdSc = New HashSet(Of RndvSdSc)
      Me.RndvScMe = New HashSet(Of RndvScMe)
      Me.RndvScLang = New HashSet(Of RndvScLang)
      Me.RndvEqCt = New HashSet(Of RndvEqCt)
      Me.RndvScIi = New HashSet(Of RndvScIi)
      ChildSamples = New HashSet(Of RndvScSc)
      ParentSamples = New HashSet(Of RndvScSc)
   End Sub

   ''' <summary>
   ''' Reachable only through IEntityWithAccessRights. It reads and writes AR, so the value ends up
   ''' stored as text in AR_STR.
   ''' </summary>
   Private Property AccessRight As RnD.Common.Enums.AccessRight Implements IEntityWithAccessRights.AccessRight
      Get
         Return AR
      End Get
      Set(value As RnD.Common.Enums.AccessRight)
         AR = value
      End Set
   End Property

   ''' <summary>
   ''' Returns a new list built from RndvScAc on each call, so adding to or removing from the result
   ''' does not change the underlying collection.
   ''' </summary>
   Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
      Get
         Return RndvScAc.Cast(Of IAccessRightEntity).ToList()
      End Get
   End Property

   ''' <summary>
   ''' Exposes the RndvSt navigation as the parent for language lookups. It is Nothing until that
   ''' navigation is set or loaded.
   ''' </summary>
   Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
      Get
         Return RndvSt
      End Get
   End Property

   ''' <summary>
   ''' Maps this entity's language properties to the parent's language properties: ST_SHORT_DESC to
   ''' SHORT_DESC and DESCRIPTION to DESCRIPTION. The cache key is the runtime type name. The
   ''' dictionary passed here is built on every call, but once a mapping is stored for the key,
   ''' GetOrAdd returns that stored mapping instead.
   ''' </summary>
   Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
      Get
         Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From {{GetType(RndvScLang).GetProperty("ST_SHORT_DESC"), GetType(RndvStLang).GetProperty("SHORT_DESC")}, _
                                                                                                                                                                  {GetType(RndvScLang).GetProperty("DESCRIPTION"), GetType(RndvStLang).GetProperty("DESCRIPTION")}})
      End Get
   End Property


   <Filterable>
   <IgnoreTrack>
   Public Property ST_SHORT_DESC As String
      Get
         ' With no language delegate the value comes from the stored main column. Once a delegate
         ' is attached, the getter returns the last value assigned through this property.
         If UpdateLanguageInstanceDelegate Is Nothing Then
            Return ST_SHORT_DESC_MAIN
         Else
            Return ST_SHORT_DESC_COMPUTED
         End If
      End Get
      Set(value As String)
         ' Blank input is normalised to Nothing, so writing "" or "   " reads back as Nothing
         ' rather than an empty string.
         If String.IsNullOrWhiteSpace(value) Then value = Nothing ' save DB space, null/DB <-> "" /WS
         If UpdateLanguageInstanceDelegate Is Nothing Then
            ST_SHORT_DESC_MAIN = value
         Else
            ' In language mode the value is handed to the delegate together with the matching
            ' localizable PropertyInfo, and ST_SHORT_DESC_MAIN is left unchanged. Single throws if
            ' the "RndvSc" metadata has no entry named ST_SHORT_DESC, or more than one.
            UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSc").Single(Function(x) x.Name = "ST_SHORT_DESC"), value, Me)
         End If
         ' The computed copy is written in both modes. This is what lets the getter return the new
         ' value right after a set while a delegate is attached.
         ST_SHORT_DESC_COMPUTED = value
      End Set
   End Property


   Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
      Get
         ' Same two-mode rule as ST_SHORT_DESC: the main column when there is no delegate,
         ' otherwise the computed copy.
         If UpdateLanguageInstanceDelegate Is Nothing Then
            Return DESCRIPTION_MAIN
         Else
            Return DESCRIPTION_COMPUTED
         End If
      End Get
      Set(value As String)
         If String.IsNullOrWhiteSpace(value) Then value = Nothing ' save DB space, null/DB <-> "" /WS
         If UpdateLanguageInstanceDelegate Is Nothing Then
            DESCRIPTION_MAIN = value
         Else
            ' Fails through Single if "RndvSc" metadata lacks exactly one DESCRIPTION entry.
            ' DESCRIPTION_MAIN keeps its old value in this branch.
            UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSc").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
         End If
         DESCRIPTION_COMPUTED = value
      End Set
   End Property

   ''' <summary>
   ''' Whether this is Nothing decides which storage ST_SHORT_DESC and DESCRIPTION use. It is
   ''' excluded from serialization and is set only through IHasLanguageEntity.
   ''' </summary>
   <IgnoreSerialization>
   Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

   ''' <summary>
   ''' Like AccessRights, this returns a fresh list on each call. Changes to the returned list do
   ''' not reach RndvScLang.
   ''' </summary>
   Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
      Get
         Return RndvScLang.Cast(Of ILanguageEntity).ToList()
      End Get
   End Property

   ''' <summary>
   ''' A Nothing argument is ignored. Any other object must be an RndvScLang, or DirectCast throws
   ''' InvalidCastException.
   ''' </summary>
   Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
      If aLangEntity IsNot Nothing Then
         RndvScLang.Add(DirectCast(aLangEntity, RndvScLang))
      End If
   End Sub

   Public Property SC As Decimal
   ''' <summary>
   ''' UNIQUE_ID reads and writes _SC, the hidden backing field of the auto-property SC. Setting
   ''' either one changes both.
   ''' </summary>
   <EntityKey(1)>
   Public Property UNIQUE_ID() As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
      Get
         Return _SC
      End Get
      Set(value As Decimal)
         _SC = value
      End Set
   End Property
   Private _ST As Decimal?
   Public Property ST() As Decimal?
      Get
         Return _ST
      End Get
      Set(value As Decimal?)
         _ST = value
      End Set
   End Property
   Private _ST_VERSION As Decimal?
   Public Property ST_VERSION() As Decimal?
      Get
         Return _ST_VERSION
      End Get
      Set(value As Decimal?)
         _ST_VERSION = value
      End Set
   End Property
   ''' <summary>
   ''' The setter is Protected, so outside code changes this only through the DESCRIPTION setter.
   ''' </summary>
   Private _DESCRIPTION_COMPUTED As String
   <Obsolete> Public Property DESCRIPTION_COMPUTED() As String
      Get
         Return _DESCRIPTION_COMPUTED
      End Get
      Protected Set(value As String)
         _DESCRIPTION_COMPUTED = value
      End Set
   End Property
   Private _DESCRIPTION_MAIN As String
   ''' <summary>
   ''' Holds DESCRIPTION while no language delegate is attached. Its setter is Protected as well.
   ''' </summary>
   <Obsolete> Public Property DESCRIPTION_MAIN() As String
      Get
         Return _DESCRIPTION_MAIN
      End Get
      Protected Set(value As String)
         _DESCRIPTION_MAIN = value
      End Set
   End Property
   ''' <summary>
   ''' Non-nullable, so a new instance starts at 0. The nullable columns such as ST or SD start as
   ''' Nothing.
   ''' </summary>
   Private _SHELF_LIFE_VAL As Decimal
   Public Property SHELF_LIFE_VAL() As Decimal
      Get
         Return _SHELF_LIFE_VAL
      End Get
      Set(value As Decimal)
         _SHELF_LIFE_VAL = value
      End Set
   End Property
   Private _SHELF_LIFE_UNIT As String
   Public Property SHELF_LIFE_UNIT() As String
      Get
         Return _SHELF_LIFE_UNIT
      End Get
      Set(value As String)
         _SHELF_LIFE_UNIT = value
      End Set
   End Property
   Private _SAMPLING_DATE As DateTimeOffset?
   <Filterable> Public Property SAMPLING_DATE() As DateTimeOffset?
      Get
         Return _SAMPLING_DATE
      End Get
      Set(value As DateTimeOffset?)
         _SAMPLING_DATE = value
      End Set
   End Property
   Private _CREATION_DATE As DateTimeOffset?
   <Filterable> Public Property CREATION_DATE() As DateTimeOffset?
      Get
         Return _CREATION_DATE
      End Get
      Set(value As DateTimeOffset?)
         _CREATION_DATE = value
      End Set
   End Property
   Private _CREATED_BY As Decimal?
   <Filterable> Public Property CREATED_BY() As Decimal?
      Get
         Return _CREATED_BY
      End Get
      Set(value As Decimal?)
         _CREATED_BY = value
      End Set
   End Property
   ''' <summary>
   ''' Raw text column behind IS_INTERVENTION. The enum property is the one meant to be used.
   ''' </summary>
   Private _IS_INTERVENTION_STR As String
   <Obsolete> Public Property IS_INTERVENTION_STR() As String
      Get
         Return _IS_INTERVENTION_STR
      End Get
      Protected Set(value As String)
         _IS_INTERVENTION_STR = value
      End Set
   End Property
   ''' <summary>
   ''' Converts the stored text on every read. A write stores the enum value's description text, so
   ''' the column only ever receives those descriptions.
   ''' </summary>
   Public Property IS_INTERVENTION() As RnD.Common.Enums.NullableBool
      Get
         Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(IS_INTERVENTION_STR)
      End Get
      Set(value As RnD.Common.Enums.NullableBool)
         IS_INTERVENTION_STR = value.GetDescription()
      End Set
   End Property
   ''' <summary>
   ''' The execution dates are plain auto-properties for IEntityWithExecDates, with no normalisation
   ''' or checking.
   ''' </summary>
   Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE
   Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE
   Private _PRIORITY As Decimal?
   <Filterable> Public Property PRIORITY() As Decimal?
      Get
         Return _PRIORITY
      End Get
      Set(value As Decimal?)
         _PRIORITY = value
      End Set
   End Property
   Private _LABEL_FORMAT As String
   <Filterable> Public Property LABEL_FORMAT() As String
      Get
         Return _LABEL_FORMAT
      End Get
      Set(value As String)
         _LABEL_FORMAT = value
      End Set
   End Property
   Private _DESCR_DOC As String
   Public Property DESCR_DOC() As String
      Get
         Return _DESCR_DOC
      End Get
      Set(value As String)
         _DESCR_DOC = value
      End Set
   End Property
   Private _DESCR_DOC_VERSION As Decimal?
   Public Property DESCR_DOC_VERSION() As Decimal?
      Get
         Return _DESCR_DOC_VERSION
      End Get
      Set(value As Decimal?)
         _DESCR_DOC_VERSION = value
      End Set
   End Property
   Private _SD As Decimal?
   Public Property SD() As Decimal?
      Get
         Return _SD
      End Get
      Set(value As Decimal?)
         _SD = value
      End Set
   End Property
   Private _DATE1 As DateTimeOffset?
   <Filterable> Public Property DATE1() As DateTimeOffset?
      Get
         Return _DATE1
      End Get
      Set(value As DateTimeOffset?)
         _DATE1 = value
      End Set
   End Property
   Private _DATE2 As DateTimeOffset?
   <Filterable> Public Property DATE2() As DateTimeOffset?
      Get
         Return _DATE2
      End Get
      Set(value As DateTimeOffset?)
         _DATE2 = value
      End Set
   End Property
   Private _DATE3 As DateTimeOffset?
   <Filterable> Public Property DATE3() As DateTimeOffset?
      Get
         Return _DATE3
      End Get
      Set(value As DateTimeOffset?)
         _DATE3 = value
      End Set
   End Property
   Private _DATE4 As DateTimeOffset?
   <Filterable> Public Property DATE4() As DateTimeOffset?
      Get
         Return _DATE4
      End Get
      Set(value As DateTimeOffset?)
         _DATE4 = value
      End Set
   End Property
   Private _DATE5 As DateTimeOffset?
   <Filterable> Public Property DATE5() As DateTimeOffset?
      Get
         Return _DATE5
      End Get
      Set(value As DateTimeOffset?)
         _DATE5 = value
      End Set
   End Property
   Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
   Private _SC_CLASS As String
   Public Property SC_CLASS() As String
      Get
         Return _SC_CLASS
      End Get
      Set(value As String)
         _SC_CLASS = value
      End Set
   End Property
   ''' <summary>
   ''' Lifecycle and status fields are plain auto-properties that only satisfy IEntityWithLifecycle
   ''' and IStatusChangingEntity.
   ''' </summary>
   Public Property LC() As Decimal? Implements IEntityWithLifecycle.LC
   Public Property LC_VERSION() As Decimal? Implements IEntityWithLifecycle.LC_VERSION
   Public Property SS() As Decimal? Implements IStatusChangingEntity.SS
   Private _CONTEXT As Decimal?
   <Filterable> Public Property CONTEXT() As Decimal?
      Get
         Return _CONTEXT
      End Get
      Set(value As Decimal?)
         _CONTEXT = value
      End Set
   End Property
   Private _HASH_PG As String
   <IgnoreTrack> Public Property HASH_PG() As String
      Get
         Return _HASH_PG
      End Get
      Set(value As String)
         _HASH_PG = value
      End Set
   End Property
   ''' <summary>
   ''' SHORT_DESC reads and writes _SC_VALUE, the backing field of this auto-property, so SC_VALUE
   ''' and SHORT_DESC are the same value.
   ''' </summary>
   Public Property SC_VALUE As String
   <Filterable> Public Property SHORT_DESC() As String Implements IHasDescriptions.SHORT_DESC
      Get
         Return _SC_VALUE
      End Get
      Set(value As String)
         _SC_VALUE = value
      End Set
   End Property
   Private _ST_SHORT_DESC_COMPUTED As String
   ''' <summary>
   ''' Holds the value ST_SHORT_DESC returns in language mode. It is written on every ST_SHORT_DESC
   ''' set.
   ''' </summary>
   <Obsolete> Public Property ST_SHORT_DESC_COMPUTED() As String
      Get
         Return _ST_SHORT_DESC_COMPUTED
      End Get
      Protected Set(value As String)
         _ST_SHORT_DESC_COMPUTED = value
      End Set
   End Property
   Private _ST_SHORT_DESC_MAIN As String
   ''' <summary>
   ''' Holds ST_SHORT_DESC while no language delegate is attached.
   ''' </summary>
   <Obsolete> Public Property ST_SHORT_DESC_MAIN() As String
      Get
         Return _ST_SHORT_DESC_MAIN
      End Get
      Protected Set(value As String)
         _ST_SHORT_DESC_MAIN = value
      End Set
   End Property
   Private _ALLOW_ANY_PP_STR As String
   <Obsolete> Public Property ALLOW_ANY_PP_STR() As String
      Get
         Return _ALLOW_ANY_PP_STR
      End Get
      Protected Set(value As String)
         _ALLOW_ANY_PP_STR = value
      End Set
   End Property
   ''' <summary>
   ''' Same text-backed enum pattern as IS_INTERVENTION, stored in ALLOW_ANY_PP_STR.
   ''' </summary>
   Public Property ALLOW_ANY_PP() As RnD.Common.Enums.NullableBool
      Get
         Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ALLOW_ANY_PP_STR)
      End Get
      Set(value As RnD.Common.Enums.NullableBool)
         ALLOW_ANY_PP_STR = value.GetDescription()
      End Set
   End Property
   Private _ALLOW_ANY_IP_STR As String
   <Obsolete> Public Property ALLOW_ANY_IP_STR() As String
      Get
         Return _ALLOW_ANY_IP_STR
      End Get
      Protected Set(value As String)
         _ALLOW_ANY_IP_STR = value
      End Set
   End Property
   ''' <summary>
   ''' Same text-backed enum pattern, stored in ALLOW_ANY_IP_STR.
   ''' </summary>
   Public Property ALLOW_ANY_IP() As RnD.Common.Enums.NullableBool
      Get
         Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
      End Get
      Set(value As RnD.Common.Enums.NullableBool)
         ALLOW_ANY_IP_STR = value.GetDescription()
      End Set
   End Property
   Private _LOG_HS_STR As String
   <Obsolete> Public Property LOG_HS_STR() As String
      Get
         Return _LOG_HS_STR
      End Get
      Protected Set(value As String)
         _LOG_HS_STR = value
      End Set
   End Property
   ''' <summary>
   ''' Same text-backed enum pattern, stored in LOG_HS_STR.
   ''' </summary>
   Public Property LOG_HS() As RnD.Common.Enums.NullableBool
      Get
         Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
      End Get
      Set(value As RnD.Common.Enums.NullableBool)
         LOG_HS_STR = value.GetDescription()
      End Set
   End Property
   Private _ALLOW_MODIFY_STR As String
   <Obsolete> Public Property ALLOW_MODIFY_STR() As String
      Get
         Return _ALLOW_MODIFY_STR
      End Get
      Protected Set(value As String)
         _ALLOW_MODIFY_STR = value
      End Set
   End Property
   ''' <summary>
   ''' Uses ConvertAllowModify rather than the NullableBool converter, because the column holds
   ''' AllowModify descriptions.
   ''' </summary>
   Public Property ALLOW_MODIFY() As RnD.Common.Enums.AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
      Get
         Return RnD.Model.EF.Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
      End Get
      Set(value As RnD.Common.Enums.AllowModify)
         ALLOW_MODIFY_STR = value.GetDescription()
      End Set
   End Property
   Private _ACTIVE_STR As String
   <Obsolete> Public Property ACTIVE_STR() As String
      Get
         Return _ACTIVE_STR
      End Get
      Protected Set(value As String)
         _ACTIVE_STR = value
      End Set
   End Property
   ''' <summary>
   ''' Backs IDeactivatableEntity.ACTIVE through ACTIVE_STR, converting in both directions.
   ''' </summary>
   Public Property ACTIVE As RnD.Common.Enums.NullableBool Implements IDeactivatableEntity.ACTIVE
      Get
         Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
      End Get
      Set(value As RnD.Common.Enums.NullableBool)
         ACTIVE_STR = value.GetDescription
      End Set
   End Property

   Private _AR_STR As String
   <Obsolete>
   Public Property AR_STR() As String
      Get
         Return _AR_STR
      End Get
      Protected Set(value As String)
         _AR_STR = value
      End Set
   End Property
   ''' <summary>
   ''' The private AccessRight property routes here, so the access right read through the interface
   ''' and the one written here share AR_STR.
   ''' </summary>
   Public Property AR() As RnD.Common.Enums.AccessRight
      Get
         Return EdmFunctions.ConvertAccessRight(AR_STR)
      End Get
      Set(value As RnD.Common.Enums.AccessRight)
         AR_STR = value.GetDescription()
      End Set
   End Property
   ''' <summary>
   ''' Created lazily on first read. The same list is then returned on every later read, so entries
   ''' added by callers build up for the life of this instance.
   ''' </summary>
   Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
   Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
      Get
         If mLifeCycleEvaluationPath Is Nothing Then
            mLifeCycleEvaluationPath = New List(Of Decimal?)
         End If
         Return mLifeCycleEvaluationPath
      End Get
   End Property
   ''' <summary>
   ''' Private storage for WHAT.
   ''' </summary>
   Private Property mWHAT As String
   Public Property WHAT As String Implements IAuditable.WHAT
      Get
         Return mWHAT
      End Get
      Set(value As String)
         ' Acts as a latch. Once the stored value equals the description of What.Submit, every
         ' later assignment is silently dropped. For example, setting Submit and then any other
         ' value still leaves Submit.
         If mWHAT = RnD.Common.Enums.What.Submit.GetDescription Then
            Return
         End If
         mWHAT = value
      End Set
   End Property
   Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
   Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
   Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
   ''' <summary>
   ''' History is on by default for each new instance.
   ''' </summary>
   Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
   ''' <summary>
   ''' The entity serves as its own auditable object.
   ''' </summary>
   Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
      Get
         Return Me
      End Get
   End Property

   ''' <summary>
   ''' Navigation properties are Overridable, which lets Entity Framework override them in generated
   ''' proxies.
   ''' </summary>
   Public Overridable Property RndvScAu() As ICollection(Of RndvScAu)
   Public Overridable Property RndvScLo() As ICollection(Of RndvScLo)
   Public Overridable Property RndvSs() As RndvSs
   Public Overridable Property RndvRqSc() As ICollection(Of RndvRqSc)
   ''' <summary>
   ''' Returned by ParentView as the parent language entity.
   ''' </summary>
   <ConfigurationalObject>
   Public Overridable Property RndvSt() As RndvSt
   Public Overridable Property RndvLc() As RndvLc
   Public Overridable Property RndvScPg() As ICollection(Of RndvScPg)
   Public Overridable Property RndvScIcs() As ICollection(Of RndvScIc)
   ''' <summary>
   ''' Source of the AccessRights list.
   ''' </summary>
   <AccessRightObject>
   Public Overridable Property RndvScAc() As ICollection(Of RndvScAc)
   Public Overridable Property RndvSchEvSc() As RndvSchEvSc
   Public Overridable Property RndvSdCellSc() As ICollection(Of RndvSdCellSc)
   Public Overridable Property RndvSdSc() As ICollection(Of RndvSdSc)
   Public Overridable Property RndvContext() As RndvContext
   Public Overridable Property RndvScMe() As ICollection(Of RndvScMe)
   ''' <summary>
   ''' Source of LanguageView and the target of AttachLanguageEntity.
   ''' </summary>
   Public Overridable Property RndvScLang() As ICollection(Of RndvScLang)
   Public Overridable Property RndvEqCt() As ICollection(Of RndvEqCt)
   Public Overridable Property RndvUs() As RndvUs
   Public Overridable Property RndvScIi() As ICollection(Of RndvScIi)
   ''' <summary>
   ''' ChildSamples and ParentSamples both hold RndvScSc link rows, one collection for each
   ''' direction of a sample-to-sample link.
   ''' </summary>
   Public Overridable Property ChildSamples() As ICollection(Of RndvScSc)
   Public Overridable Property ParentSamples() As ICollection(Of RndvScSc)

   ''' <summary>
   ''' The text form is produced by RnDConnection.GetStringFunction, not by this class.
   ''' </summary>
   Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
   End Function
End Class

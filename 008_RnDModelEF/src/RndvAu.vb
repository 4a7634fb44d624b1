' Holds one attribute configuration record: its scalar columns, its many child collections, and
' adapters that let other code use it through its interfaces. The three localizable texts,
' SHORT_DESC, DESCRIPTION and VALUE/DEFAULT_VALUE, depend on UpdateLanguageInstanceDelegate.
' Without the delegate they read and write the _MAIN fields; with it they read the _COMPUTED
' fields and pass each write to the delegate, and every write also refreshes _COMPUTED. Flag and
' type columns are stored as obsolete _STR strings, and enum-typed twins convert to and from them
' on every access. AU and the private ID share one backing field, RndvAuSql and
' SqlNavigationProperty share another, and audit state such as WHAT and EnableHistory lives on the
' entity, which returns itself as its own auditable entity.
Option Strict On
Imports System.ComponentModel.DataAnnotations
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

   ''' <summary>
''' -- UDM Attributes (Stores attribute configurational values) --
''' </summary>
<ObjectType(ObjectType.Attribute, 2)>
   <HistoryTable(GetType(RndvAuHs))> <HistoryDetails(GetType(RndvAuHsDetails))>
   Partial Public Class RndvAu
       Inherits BaseEntity
       Implements IParentOfFilterableEntity
       Implements IHasLocalizableValue
       Implements IHasDescriptions
       Implements IEntityWithLifecycle
       Implements Common.History.IAuditable
       Implements IHasAuditableEntity
       Implements IEntityWithAttributes
       Implements IConfigurationalEntityWithVersioning
       Implements IDeactivatableEntity
       Implements ITransferableEntityWithVersioning
       Implements IHasSequence
       Implements IHasSqlEntity(Of RndvAuSql)
       Implements IEntityWithEffectiveDates
       Implements IConfEntityWithNumericId
       Implements IStatusChangingEntity
       Implements IStatusChangingConfigurationEntity
       Implements IAssignableToWorkspace
	Implements IEntityWithLastComment

       ''' <summary>
       ''' Backing list for LifeCycleEvaluationPath. It stays Nothing until that property is first
       ''' read, so entities that never evaluate a lifecycle do not allocate it.
       ''' </summary>
       Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

       ''' <summary>
       ''' Turns history on for every new instance and gives each navigation collection an empty
       ''' HashSet. Callers, including AttachLanguageEntity, can then Add to any collection straight
       ''' away without checking for Nothing.
       ''' </summary>
       Public Sub New()
           EnableHistory = True
           ' Each assignment below replaces Nothing with an empty set. Removing one would make the
           ' matching property Nothing on a fresh entity, and the first Add or enumeration on it
           ' would throw a NullReferenceException.
           Me.RndvWsIcAu = New HashSet(Of RndvWsIcAu)
           Me.RndvScMeAu = New HashSet(Of RndvScMeAu)
           Me.RndvScAu = New HashSet(Of RndvScAu)
           Me.RndvScIcAu = New HashSet(Of RndvScIcAu)
           Me.RndvScPaAu = New HashSet(Of RndvScPaAu)
           Me.RndvScPgAu = New HashSet(Of RndvScPgAu)
           Me.RndvWsAu = New HashSet(Of RndvWsAu)
           Me.RndvPlAu = New HashSet(Of RndvPlAu)
           Me.RndvPlIcAu = New HashSet(Of RndvPlIcAu)
           Me.RndvPltIpAu = New HashSet(Of RndvPltIpAu)
           Me.RndvRqAu = New HashSet(Of RndvRqAu)
           Me.RndvRqIcAu = New HashSet(Of RndvRqIcAu)
           Me.RndvWpAu = New HashSet(Of RndvWpAu)
           Me.RndvEqAu = New HashSet(Of RndvEqAu)
           Me.RndvRtAu = New HashSet(Of RndvRtAu)
           Me.RndvUsAu = New HashSet(Of RndvUsAu)
           Me.RndvUpAu = New HashSet(Of RndvUpAu)
           Me.RndvStAu = New HashSet(Of RndvStAu)
           Me.RndvCyAu = New HashSet(Of RndvCyAu)
           Me.RndvMtAu = New HashSet(Of RndvMtAu)
           Me.RndvPrMtAu = New HashSet(Of RndvPrMtAu)
           Me.RndvIpIeAu = New HashSet(Of RndvIpIeAu)
           Me.RndvPpPrAu = New HashSet(Of RndvPpPrAu)
           Me.RndvIeAu = New HashSet(Of RndvIeAu)
           Me.RndvIpAu = New HashSet(Of RndvIpAu)
           Me.RndvPtAu = New HashSet(Of RndvPtAu)
           Me.RndvStPpAu = New HashSet(Of RndvStPpAu)
           Me.RndvStIpAu = New HashSet(Of RndvStIpAu)
           Me.RndvRtIpAu = New HashSet(Of RndvRtIpAu)
           Me.RndvRtStAu = New HashSet(Of RndvRtStAu)
           Me.RndvRtRtAu = New HashSet(Of RndvRtRtAu)
           Me.RndvPpAu = New HashSet(Of RndvPpAu)
           Me.RndvPrAu = New HashSet(Of RndvPrAu)
           Me.RndvDcAu = New HashSet(Of RndvDcAu)
           Me.RndvCsAu = New HashSet(Of RndvCsAu)
           Me.RndvLcAu = New HashSet(Of RndvLcAu)
           Me.RndvLoAu = New HashSet(Of RndvLoAu)
           Me.RndvPtIpAu = New HashSet(Of RndvPtIpAu)
           ' RndvAuLang must be initialized here because LanguageView enumerates it and
           ' AttachLanguageEntity adds to it without a null check.
           Me.RndvAuLang = New HashSet(Of RndvAuLang)
           Me.RndvWfAu = New HashSet(Of RndvWfAu)
           Me.RndvWfIcAu = New HashSet(Of RndvWfIcAu)
           Me.RndvSpAu = New HashSet(Of RndvSpAu)
           Me.RndvSpIcAu = New HashSet(Of RndvSpIcAu)
           Me.RndvWfTpAu = New HashSet(Of RndvWfTpAu)
           Me.RndvWfTpIpAu = New HashSet(Of RndvWfTpIpAu)
           Me.RndvFrAu = New HashSet(Of RndvFrAu)
           Me.RndvFrIpAu = New HashSet(Of RndvFrIpAu)
           Me.RndvIpIePsAu = New HashSet(Of RndvIpIePsAu)
           Me.RndvBomItemAu = New HashSet(Of RndvBomItemAu)
           Me.RndvWtAu = New HashSet(Of RndvWtAu)
           Me.RndvPltAu = New HashSet(Of RndvPltAu)
           Me.RndvWtIpAu = New HashSet(Of RndvWtIpAu)
           Me.RndvPtCellStAu = New HashSet(Of RndvPtCellStAu)
           Me.RndvRpAu = New HashSet(Of RndvRpAu)
           Me.RndvRtPpAu = New HashSet(Of RndvRtPpAu)
           Me.RndvSdAu = New HashSet(Of RndvSdAu)
           Me.RndvSdIcAu = New HashSet(Of RndvSdIcAu)
           Me.RndvBomExplosionAu = New HashSet(Of RndvBomExplosionAu)
           Me.RndvCompAu = New HashSet(Of RndvCompAu)
           Me.RndvSpIiCompAu = New HashSet(Of RndvSpIiCompAu)
           Me.RndvEnIcAu = New HashSet(Of RndvEnIcAu)
           Me.RndvEnIiPsAu = New HashSet(Of RndvEnIiPsAu)
           Me.RndvEnAu = New HashSet(Of RndvEnAu)
           Me.RndvEnIiCompAu = New HashSet(Of RndvEnIiCompAu)
           Me.RndvMaterialAu = New HashSet(Of RndvMaterialAu)
           Me.RndvEtAu = New HashSet(Of RndvEtAu)
           Me.RndvSchAu = New HashSet(Of RndvSchAu)
           Me.RndvSchtAu = New HashSet(Of RndvSchtAu)
           Me.RndvPcAu = New HashSet(Of RndvPcAu)
       End Sub

       'Implements IParentOfFilterableEntity
       Private ReadOnly Property IParentOfFilterableEntity_ID As Decimal Implements IParentOfFilterableEntity.ID
           Get
               ' Returns the value of the private ID property, which reads the same _AU field that
               ' backs AU, so this interface ID always equals AU.
               Return Me.ID
           End Get
       End Property

       'Implements IParentOfFilterableEntity
       Private ReadOnly Property IParentOfFilterableEntity_ACTIVE As NullableBool Implements IParentOfFilterableEntity.ACTIVE
           Get
               ' Passes through the enum-typed ACTIVE, which is parsed from ACTIVE_STR on each
               ' read; changing ACTIVE_STR changes what filter code sees here.
               Return Me.ACTIVE
           End Get
       End Property

       'Implements IParentOfFilterableEntity
       Private ReadOnly Property DisplayTitle As String Implements IParentOfFilterableEntity.DisplayTitle
           Get
               ' The display title is DESCRIPTION, so it follows the same switch: _COMPUTED when
               ' the language delegate is set, _MAIN otherwise.
               Return Me.DESCRIPTION
           End Get
       End Property

       ''' <summary>
       ''' implements IHasLocalizableValue
       ''' </summary>
       ''' <returns></returns>
       <Filterable>
       Public Property SHORT_DESC As String Implements IHasLocalizableValue.Value, IHasDescriptions.SHORT_DESC
           Get
               ' With a language delegate attached, the value comes from _COMPUTED, the last text
               ' written through the setter; otherwise it comes from the stored _MAIN column
               ' value.
               If UpdateLanguageInstanceDelegate IsNot Nothing Then
                   Return [SHORT_DESC_COMPUTED]
               Else
                   Return [SHORT_DESC_MAIN]
               End If
           End Get
           Set(value As String)
               ' Blank input is folded to Nothing before storing. For example, "   " or "" is
               ' saved as Nothing in both the target field and SHORT_DESC_COMPUTED, so an empty
               ' description is never stored as whitespace.
               If String.IsNullOrWhiteSpace(value) = True Then value = Nothing
               ' When the delegate is set, the write goes to it together with the SHORT_DESC
               ' metadata entry from LanguageMetadataCache, and SHORT_DESC_MAIN is left untouched.
               ' Single throws unless exactly one localizable property of RndvAu has that name.
               If UpdateLanguageInstanceDelegate IsNot Nothing Then
                   'call outside action method to store value in the language instance (associated through AU)
                   UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvAu)).Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
               Else
                   ' With no delegate, the text is written directly to the stored main column.
                   Me.SHORT_DESC_MAIN = value
               End If
               ' Runs in both branches, so _COMPUTED always holds the last value set. If a
               ' delegate is attached later, the getter at once returns that value instead of
               ' falling back to _MAIN.
               SHORT_DESC_COMPUTED = value
           End Set
       End Property

       ''' <summary> implements IHasDescription.Text
       ''' </summary>
       ''' <returns></returns>    
       <Filterable>
       Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
           Get
               ' Same read switch as SHORT_DESC: _COMPUTED when a language delegate is attached,
               ' _MAIN otherwise.
               If UpdateLanguageInstanceDelegate IsNot Nothing Then
                   Return [DESCRIPTION_COMPUTED]
               Else
                   Return [DESCRIPTION_MAIN]
               End If
           End Get
           Set(value As String)
               ' Whitespace-only or empty input becomes Nothing before either branch runs.
               If String.IsNullOrWhiteSpace(value) = True Then value = Nothing
               ' Sends the value to the delegate with the metadata entry named DESCRIPTION. The
               ' entry must exist exactly once or Single throws before anything is stored.
               If UpdateLanguageInstanceDelegate IsNot Nothing Then
                   'call outside action method to store value in the language instance (associated through AU)
                   UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvAu)).Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
               Else
                   ' The direct path stores only into DESCRIPTION_MAIN.
                   Me.DESCRIPTION_MAIN = value
               End If
               ' Keeps DESCRIPTION_COMPUTED in step with every write, whichever branch stored it.
               DESCRIPTION_COMPUTED = value
           End Set
       End Property

       ' The DEFAULT_VALUE column under its own name; VALUE reads and writes it.
       Public Property DEFAULT_VALUE As String
           Get
               ' Reading DEFAULT_VALUE goes through VALUE's delegate switch, so both names always
               ' return the same text.
               Return VALUE
           End Get
           Set(value As String)
               ' Writing DEFAULT_VALUE runs VALUE's whitespace folding and delegate routing, so
               ' the two names behave the same on write too.
               VALUE = value
           End Set
       End Property
       ''' <summary>
       ''' VALUE is the property that does the work for DEFAULT_VALUE, and its storage fields are
       ''' DEFAULT_VALUE_MAIN and DEFAULT_VALUE_COMPUTED.
       ''' </summary>
       <IgnoreTrack>
       Public Property VALUE As String
           Get
               ' Chooses between the two DEFAULT_VALUE fields depending on whether the language
               ' delegate is set.
               If UpdateLanguageInstanceDelegate IsNot Nothing Then
                   Return [DEFAULT_VALUE_COMPUTED]
               Else
                   Return [DEFAULT_VALUE_MAIN]
               End If
           End Get
           Set(value As String)
               ' Blank default values are stored as Nothing; for example, a tab-only string
               ' becomes Nothing.
               If String.IsNullOrWhiteSpace(value) = True Then value = Nothing
               ' The metadata lookup uses the name DEFAULT_VALUE, not VALUE, because the
               ' localizable entry is registered under the column's name.
               If UpdateLanguageInstanceDelegate IsNot Nothing Then
                   'call outside action method to store value in the language instance (associated through AU)
                   UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvAu)).Single(Function(x) x.Name = "DEFAULT_VALUE"), value, Me)
               Else
                   ' With no delegate, only DEFAULT_VALUE_MAIN is changed.
                   Me.DEFAULT_VALUE_MAIN = value
               End If
               ' DEFAULT_VALUE_COMPUTED always receives the last written value, so the
               ' delegate-mode getter stays current.
               DEFAULT_VALUE_COMPUTED = value
           End Set
       End Property

       ''' <summary>
       ''' Exposes FORMAT to code that sees the entity through IEntityWithFormat; the value is read
       ''' live, not copied.
       ''' </summary>
       Private ReadOnly Property IEntityWithFormat_Format As String Implements IEntityWithFormat.Format
           Get
               Return Me.FORMAT
           End Get
       End Property

       ''' <summary>
       ''' This is the switch for all three localizable properties. When it is Nothing they use the
       ''' _MAIN fields; once assigned, reads come from _COMPUTED and writes call it. It is private,
       ''' so it is reached only through IHasLanguageEntity.
       ''' </summary>
       <IgnoreSerialization>
       Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

       ''' <summary>
       ''' Builds a new list on each call from the RndvAuLang collection. Adding to or removing from
       ''' the returned list does not change RndvAuLang; use AttachLanguageEntity for that.
       ''' </summary>
       Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
           Get
               Return Me.RndvAuLang.Cast(Of ILanguageEntity)().ToList()
           End Get
       End Property

       ''' <summary>
       ''' Adds a language row to RndvAuLang and ignores Nothing. The DirectCast throws
       ''' InvalidCastException if the object is any ILanguageEntity other than RndvAuLang.
       ''' </summary>
       Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
           If aLangEntity Is Nothing = False Then
               Me.RndvAuLang.Add(DirectCast(aLangEntity, RndvAuLang))
           End If
       End Sub

       ''' <summary>
       ''' Numeric key column. Its compiler-generated _AU field is shared with the private ID
       ''' property below, so setting either one sets both.
       ''' </summary>
       Public Property AU As Decimal
       ''' <summary>
       ''' Implements IConfEntityWithNumericId.ID
       ''' </summary>
       ''' <returns></returns>
       <EntityKey(1)>
       Private Property ID As Decimal Implements IConfEntityWithNumericId.ID
           Get
               ' Reads the auto-property field of AU directly, making ID an alias of AU instead of
               ' a separate column.
               Return _AU
           End Get
           Set(value As Decimal)
               ' Writing ID overwrites AU; for example, setting ID to 42 makes AU return 42.
               _AU = value
           End Set
       End Property

       ''' <summary>
       ''' Version number shared with the versioning and transfer interfaces this class implements.
       ''' </summary>
       Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

       ''' <summary>
       ''' Start of the effective period. Nothing means no start is set, since the type is nullable.
       ''' </summary>
       Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

       ''' <summary>
       ''' End of the effective period, also nullable.
       ''' </summary>
       Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

       ''' <summary>
       ''' Holds DESCRIPTION's text for delegate mode; only DESCRIPTION's setter writes it from
       ''' outside this class's descendants.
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
       ''' <summary>
       ''' Raw stored description. The setter is protected, so outside code changes it only through
       ''' DESCRIPTION when no language delegate is set.
       ''' </summary>
       <Obsolete>
       Public Property DESCRIPTION_MAIN As String
           Get
               Return _DESCRIPTION_MAIN
           End Get
           Protected Set(value As String)
               _DESCRIPTION_MAIN = value
           End Set
       End Property

       Public Property STORE_DB As String

       ''' <summary>
       ''' Raw text form of INHERIT_AU. The enum property reads and writes this string; nothing else
       ''' stores it.
       ''' </summary>
       Private _INHERIT_AU_STR As String
       <Obsolete>
       Public Property INHERIT_AU_STR As String
           Get
               Return _INHERIT_AU_STR
           End Get
           Protected Set(value As String)
               _INHERIT_AU_STR = value
           End Set
       End Property

       ''' <summary>
       ''' Parses INHERIT_AU_STR on every read. Setting the enum stores its description text, so a
       ''' set followed by a get returns the value through EdmFunctions.ConvertThreeState.
       ''' </summary>
       Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
           Get
               Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
           End Get
           Set(value As ThreeState)
               INHERIT_AU_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' Raw binary column, stored as given with no conversion.
       ''' </summary>
       Public Property SHORTCUT As Byte()

       ''' <summary>
       ''' Text form of VALUE_LIST_TP; changing it directly changes what the enum property returns.
       ''' </summary>
       Private _VALUE_LIST_TP_STR As String
       <Obsolete>
       Public Property VALUE_LIST_TP_STR As String
           Get
               Return _VALUE_LIST_TP_STR
           End Get
           Protected Set(value As String)
               _VALUE_LIST_TP_STR = value
           End Set
       End Property

       ''' <summary>
       ''' Enum view of VALUE_LIST_TP_STR, converted on each access. Setting it replaces the string
       ''' with the enum's description.
       ''' </summary>
       Public Property VALUE_LIST_TP As ValueListType
           Get
               Return EdmFunctions.ConvertValueListType(VALUE_LIST_TP_STR)
           End Get
           Set(value As ValueListType)
               VALUE_LIST_TP_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' Delegate-mode storage behind VALUE and DEFAULT_VALUE.
       ''' </summary>
       Private _DEFAULT_VALUE_COMPUTED As String
       <Obsolete>
       Public Property DEFAULT_VALUE_COMPUTED As String
           Get
               Return _DEFAULT_VALUE_COMPUTED
           End Get
           Protected Set(value As String)
               _DEFAULT_VALUE_COMPUTED = value
           End Set
       End Property

       Private _DEFAULT_VALUE_MAIN As String
       ''' <summary>
       ''' Stored default value used when no language delegate is set.
       ''' </summary>
       <Obsolete>
       Public Property DEFAULT_VALUE_MAIN As String
           Get
               Return _DEFAULT_VALUE_MAIN
           End Get
           Protected Set(value As String)
               _DEFAULT_VALUE_MAIN = value
           End Set
       End Property

       ''' <summary>
       ''' Marked Filterable like SHORT_DESC and DESCRIPTION; unlike them it is a plain auto
       ''' property with no localization.
       ''' </summary>
       <Filterable>
       Public Property UNIT As String

       <Filterable>
       Public Property FORMAT As String

       Public Property RUN_MODE As String

       Public Property SERVICE As String

       Public Property CF_VALUE As String

       Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

       Public Property AU_CLASS As String

       ''' <summary>
       ''' Scalar lifecycle id; the RndvLc navigation property is declared separately below.
       ''' </summary>
       Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

       Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

       ''' <summary>
       ''' Scalar status id used by the status-changing interface; RndvSs is declared separately.
       ''' </summary>
       Public Property SS As Decimal? Implements IStatusChangingEntity.SS

       ''' <summary>
       ''' String storage behind DSP_TP.
       ''' </summary>
       Private _DSP_TP_STR As String
       <Obsolete>
       Public Property DSP_TP_STR As String
           Get
               Return _DSP_TP_STR
           End Get
           Protected Set(value As String)
               _DSP_TP_STR = value
           End Set
       End Property

       ''' <summary>
       ''' Converts DSP_TP_STR through EdmFunctions.ConvertDisplayType on each read, and stores the
       ''' enum's description text on write.
       ''' </summary>
       Public Property DSP_TP As DisplayType
           Get
               Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
           End Get
           Set(value As DisplayType)
               DSP_TP_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' Delegate-mode storage behind SHORT_DESC.
       ''' </summary>
       Private _SHORT_DESC_COMPUTED As String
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
       ''' Stored short description used when no language delegate is set.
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

       ''' <summary>
       ''' String storage behind IS_PROTECTED.
       ''' </summary>
       Private _IS_PROTECTED_STR As String
       <Obsolete>
       Public Property IS_PROTECTED_STR As String
           Get
               Return _IS_PROTECTED_STR
           End Get
           Protected Set(value As String)
               _IS_PROTECTED_STR = value
           End Set
       End Property

       ''' <summary>
       ''' ThreeState view of IS_PROTECTED_STR, parsed the same way as INHERIT_AU.
       ''' </summary>
       Public Property IS_PROTECTED As ThreeState
           Get
               Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
           End Get
           Set(value As ThreeState)
               IS_PROTECTED_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' String storage behind LOG_HS.
       ''' </summary>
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
       ''' NullableBool view of LOG_HS_STR. Reads parse the string and writes store the enum's
       ''' description.
       ''' </summary>
       Public Property LOG_HS As NullableBool
           Get
               Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
           End Get
           Set(value As NullableBool)
               LOG_HS_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' String storage behind NEW_VAL_ALLOWED.
       ''' </summary>
       Private _NEW_VAL_ALLOWED_STR As String
       <Obsolete>
       Public Property NEW_VAL_ALLOWED_STR As String
           Get
               Return _NEW_VAL_ALLOWED_STR
           End Get
           Protected Set(value As String)
               _NEW_VAL_ALLOWED_STR = value
           End Set
       End Property

       ''' <summary>
       ''' NullableBool view of NEW_VAL_ALLOWED_STR, converted on each access.
       ''' </summary>
       Public Property NEW_VAL_ALLOWED As NullableBool
           Get
               Return EdmFunctions.ConvertNullableBool(NEW_VAL_ALLOWED_STR)
           End Get
           Set(value As NullableBool)
               NEW_VAL_ALLOWED_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' String storage behind SINGLE_VALUED.
       ''' </summary>
       Private _SINGLE_VALUED_STR As String
       <Obsolete>
       Public Property SINGLE_VALUED_STR As String
           Get
               Return _SINGLE_VALUED_STR
           End Get
           Protected Set(value As String)
               _SINGLE_VALUED_STR = value
           End Set
       End Property

       ''' <summary>
       ''' NullableBool view of SINGLE_VALUED_STR, converted on each access.
       ''' </summary>
       Public Property SINGLE_VALUED As NullableBool
           Get
               Return EdmFunctions.ConvertNullableBool(SINGLE_VALUED_STR)
           End Get
           Set(value As NullableBool)
               SINGLE_VALUED_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' String storage behind ALLOW_MODIFY.
       ''' </summary>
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
       ''' Lifecycle-facing enum view of ALLOW_MODIFY_STR, converted through
       ''' EdmFunctions.ConvertAllowModify.
       ''' </summary>
       Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
           Get
               Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
           End Get
           Set(value As AllowModify)
               ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' String storage behind ACTIVE, and so behind the filterable ACTIVE exposed above.
       ''' </summary>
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
       ''' Deactivation flag. Reads parse ACTIVE_STR, and writes store the description of the given
       ''' NullableBool.
       ''' </summary>
       Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
           Get
               Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
           End Get
           Set(value As NullableBool)
               ACTIVE_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' String storage behind COMMENT_REQUIRED.
       ''' </summary>
       Private _COMMENT_REQUIRED_STR As String
       <Obsolete>
       Public Property COMMENT_REQUIRED_STR As String
           Get
               Return _COMMENT_REQUIRED_STR
           End Get
           Protected Set(value As String)
               _COMMENT_REQUIRED_STR = value
           End Set
       End Property

       ''' <summary>
       ''' NullableBool view of COMMENT_REQUIRED_STR, converted on each access.
       ''' </summary>
       Public Property COMMENT_REQUIRED As NullableBool
           Get
               Return EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
           End Get
           Set(value As NullableBool)
               COMMENT_REQUIRED_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       ''' <summary>
       ''' String storage behind TRANSFERRED.
       ''' </summary>
       Private _TRANSFERRED_STR As String
       <Obsolete>
       Public Property TRANSFERRED_STR As String
           Get
               Return _TRANSFERRED_STR
           End Get
           Protected Set(value As String)
               _TRANSFERRED_STR = value
           End Set
       End Property

       ''' <summary>
       ''' Transfer flag for the versioned-transfer interface, kept as text in TRANSFERRED_STR.
       ''' </summary>
       Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
           Get
               Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
           End Get
           Set(value As NullableBool)
               TRANSFERRED_STR = EnumExtensions.GetDescription(value)
           End Set
       End Property

       Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

       ''' <summary>
       ''' Created lazily on first read, and the same list instance is returned afterwards. Items a
       ''' caller adds stay on the entity for its lifetime.
       ''' </summary>
       Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
           Get
               If mLifeCycleEvaluationPath Is Nothing Then
                   mLifeCycleEvaluationPath = New List(Of Decimal?)
               End If
               Return mLifeCycleEvaluationPath
           End Get
       End Property

       ''' <summary>
       ''' Private storage for WHAT; the public setter decides whether a write reaches it.
       ''' </summary>
       Private Property mWHAT As String

       Public Property WHAT As String Implements Common.History.IAuditable.WHAT
           Get
               Return mWHAT
           End Get
           Set(value As String)
               ' Once WHAT holds the ObjectCreated description, further assignments are ignored,
               ' so a newly created entity keeps that marker even when later changes try to
               ' overwrite it. Any other current value lets the write through.
               If mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.ObjectCreated) Then
                   mWHAT = value
               End If
           End Set
       End Property

       Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

       Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

       Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

       ''' <summary>
       ''' Set to True by the constructor, so history is on unless a caller turns it off.
       ''' </summary>
       Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

       ''' <summary>
       ''' Returns the entity itself, so audit code that asks IHasAuditableEntity for the auditable
       ''' object gets this instance's WHAT, TR_SEQ and EV_SEQ.
       ''' </summary>
       Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
           Get
               Return Me
           End Get
       End Property

       ''' <summary>
       ''' Overridable navigation to the status record, separate from the scalar SS column.
       ''' </summary>
       Public Overridable Property RndvSs As RndvSs

       Public Overridable Property RndvLc As RndvLc

       Public Overridable Property RndvWsIcAu As ICollection(Of RndvWsIcAu)

       Private _RndvAuSql As RndvAuSql
       ''' <summary>
       ''' The only property that touches _RndvAuSql, apart from RndvAuSql, which forwards to it.
       ''' </summary>
       Public Overridable Property SqlNavigationProperty As RndvAuSql Implements IHasSqlEntity(Of RndvAuSql).SqlNavigationProperty
           Get
               Return _RndvAuSql
           End Get
           Set(value As RndvAuSql)
               _RndvAuSql = value
           End Set
       End Property
       ' The SQL row under its navigation name; SqlNavigationProperty holds it.
       Public Property RndvAuSql As RndvAuSql
           Get
               ' Forwards to SqlNavigationProperty, so both names return the same object.
               Return SqlNavigationProperty
           End Get
           Set(value As RndvAuSql)
               ' Assigning here replaces the object SqlNavigationProperty returns.
               SqlNavigationProperty = value
           End Set
       End Property

       Public Overridable Property RndvScMeAu As ICollection(Of RndvScMeAu)

       Public Overridable Property RndvScAu As ICollection(Of RndvScAu)

       Public Overridable Property RndvScIcAu As ICollection(Of RndvScIcAu)

       Public Overridable Property RndvScPaAu As ICollection(Of RndvScPaAu)

       Public Overridable Property RndvScPgAu As ICollection(Of RndvScPgAu)

       Public Overridable Property RndvWsAu As ICollection(Of RndvWsAu)

       Public Overridable Property RndvPlAu As ICollection(Of RndvPlAu)

       Public Overridable Property RndvPlIcAu As ICollection(Of RndvPlIcAu)

       Public Overridable Property RndvPltIpAu As ICollection(Of RndvPltIpAu)

       Public Overridable Property RndvRqAu As ICollection(Of RndvRqAu)

       Public Overridable Property RndvRqIcAu As ICollection(Of RndvRqIcAu)

       Public Overridable Property RndvWpAu As ICollection(Of RndvWpAu)

       Public Overridable Property RndvEqAu As ICollection(Of RndvEqAu)

       Public Overridable Property RndvRtAu As ICollection(Of RndvRtAu)

       Public Overridable Property RndvUsAu As ICollection(Of RndvUsAu)

       Public Overridable Property RndvUpAu As ICollection(Of RndvUpAu)

       Public Overridable Property RndvStAu As ICollection(Of RndvStAu)

       Public Overridable Property RndvCyAu As ICollection(Of RndvCyAu)

       Public Overridable Property RndvMtAu As ICollection(Of RndvMtAu)

       Public Overridable Property RndvPrMtAu As ICollection(Of RndvPrMtAu)

       Public Overridable Property RndvIpIeAu As ICollection(Of RndvIpIeAu)

       Public Overridable Property RndvPpPrAu As ICollection(Of RndvPpPrAu)

       Public Overridable Property RndvIeAu As ICollection(Of RndvIeAu)

       Public Overridable Property RndvIpAu As ICollection(Of RndvIpAu)

       Public Overridable Property RndvPtAu As ICollection(Of RndvPtAu)

       Public Overridable Property RndvStPpAu As ICollection(Of RndvStPpAu)

       Public Overridable Property RndvStIpAu As ICollection(Of RndvStIpAu)

       Public Overridable Property RndvRtIpAu As ICollection(Of RndvRtIpAu)

       Public Overridable Property RndvRtStAu As ICollection(Of RndvRtStAu)

       Public Overridable Property RndvRtRtAu As ICollection(Of RndvRtRtAu)

       Public Overridable Property RndvPpAu As ICollection(Of RndvPpAu)

       Public Overridable Property RndvPrAu As ICollection(Of RndvPrAu)

       Public Overridable Property RndvDcAu As ICollection(Of RndvDcAu)

       Public Overridable Property RndvCsAu As ICollection(Of RndvCsAu)

       Public Overridable Property RndvLcAu As ICollection(Of RndvLcAu)

       Public Overridable Property RndvLoAu As ICollection(Of RndvLoAu)

       Public Overridable Property RndvPtIpAu As ICollection(Of RndvPtIpAu)

       ''' <summary>
       ''' Language rows for this attribute; LanguageView and AttachLanguageEntity both work on this
       ''' collection.
       ''' </summary>
       Public Overridable Property RndvAuLang As ICollection(Of RndvAuLang)

       Public Overridable Property RndvWfAu As ICollection(Of RndvWfAu)

       Public Overridable Property RndvWfIcAu As ICollection(Of RndvWfIcAu)

       Public Overridable Property RndvSpAu As ICollection(Of RndvSpAu)

       Public Overridable Property RndvSpIcAu As ICollection(Of RndvSpIcAu)

       Public Overridable Property RndvWfTpAu As ICollection(Of RndvWfTpAu)

       Public Overridable Property RndvWfTpIpAu As ICollection(Of RndvWfTpIpAu)

       Public Overridable Property RndvFrAu As ICollection(Of RndvFrAu)

       Public Overridable Property RndvFrIpAu As ICollection(Of RndvFrIpAu)

       Public Overridable Property RndvIpIePsAu As ICollection(Of RndvIpIePsAu)

       Public Overridable Property RndvBomItemAu As ICollection(Of RndvBomItemAu)

       Public Overridable Property RndvWtAu As ICollection(Of RndvWtAu)

       Public Overridable Property RndvPltAu As ICollection(Of RndvPltAu)

       Public Overridable Property RndvWtIpAu As ICollection(Of RndvWtIpAu)

       Public Overridable Property RndvPtCellStAu As ICollection(Of RndvPtCellStAu)

       Public Overridable Property RndvRpAu As ICollection(Of RndvRpAu)

       Public Overridable Property RndvRtPpAu As ICollection(Of RndvRtPpAu)

       Public Overridable Property RndvSdAu As ICollection(Of RndvSdAu)

       Public Overridable Property RndvSdIcAu As ICollection(Of RndvSdIcAu)

       Public Overridable Property RndvBomExplosionAu As ICollection(Of RndvBomExplosionAu)

       Public Overridable Property RndvCompAu As ICollection(Of RndvCompAu)

       Public Overridable Property RndvSpIiCompAu As ICollection(Of RndvSpIiCompAu)

       Public Overridable Property RndvEnIcAu As ICollection(Of RndvEnIcAu)

       Public Overridable Property RndvEnIiPsAu As ICollection(Of RndvEnIiPsAu)

       Public Overridable Property RndvEnAu As ICollection(Of RndvEnAu)

       Public Overridable Property RndvEnIiCompAu As ICollection(Of RndvEnIiCompAu)

       Public Overridable Property RndvMaterialAu As ICollection(Of RndvMaterialAu)

       Public Overridable Property RndvEtAu As ICollection(Of RndvEtAu)

       Public Overridable Property RndvSchAu As ICollection(Of RndvSchAu)

       Public Overridable Property RndvSchtAu As ICollection(Of RndvSchtAu)

       Public Overridable Property RndvPcAu As ICollection(Of RndvPcAu)

       ''' <summary>
       ''' Builds the text through RnDConnection.GetStringFunction instead of from this class's own
       ''' fields, so the format is decided there.
       ''' </summary>
       Public Overrides Function ToString() As String
           Return RnDConnection.GetStringFunction(Me)
       End Function

   End Class

' A configuration entity that carries chart titles, axis labels, data-point settings, lifecycle,
' access-right, audit and localization data, with history types named by its class attributes.
' Localizable text properties share one write path: blank input becomes Nothing, the value goes
' either to a language delegate or to the matching *_MAIN field, and it is always copied into
' *_COMPUTED; reads return *_COMPUTED while a delegate is set and *_MAIN otherwise. Flag-like
' values are kept as strings (*_STR) and exposed as enums that are converted on every read and
' written back through GetDescription. The constructor must run before child entities or language
' rows are attached, because it creates every child collection.
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF.Enums
Imports RnD.Model.EF.Utilities
Imports RnD.Common.MetaData

<HistoryTable(GetType(RndvCyHs))> _
<HistoryDetails(GetType(RndvCyHsDetails))> _
<ObjectType(RnD.Common.Enums.ObjectType.ChartType, 9)> _
Partial Public Class RndvCy
  Inherits BaseEntity
  Implements IEntityWithAccessRights, IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable,
             IHasAuditableEntity, IEntityWithAttributes, IConfigurationalEntityWithVersioning, IDeactivatableEntity,
             ITransferableEntityWithVersioning, IHasSequence, IEntityWithEffectiveDates, IConfEntityWithNumericId,
             IStatusChangingEntity, IStatusChangingConfigurationEntity, IAssignableToWorkspace, IEntityWithLastComment

  ''' <summary>
  ''' Starts every child collection empty so that AttachLanguageEntity and the access-right and
  ''' language views work on a new instance without null checks. It turns history on by default and
  ''' leaves the lifecycle path unset until LifeCycleEvaluationPath first builds it.
  ''' </summary>
  Sub New()
    mLifeCycleEvaluationPath = Nothing
    EnableHistory = True
    Me.RndvCyAc = New HashSet(Of RndvCyAc)()
    Me.RndvPrCy = New HashSet(Of RndvPrCy)()
    Me.RndvCyStyle = New HashSet(Of RndvCyStyle)()
    RndvChs = New HashSet(Of RndvCh)()
    Me.RndvCyAu = New HashSet(Of RndvCyAu)()
    Me.RndvCyLang = New HashSet(Of RndvCyLang)()
  End Sub

#Region "access rights"

  ''' <summary>
  ''' Private interface implementation that simply forwards to AR, so callers using
  ''' IEntityWithAccessRights go through the same string conversion as direct users of AR.
  ''' </summary>
  Private Property AccessRight As RnD.Common.Enums.AccessRight Implements IEntityWithAccessRights.AccessRight
    Get
      Return AR
    End Get
    Set(value As RnD.Common.Enums.AccessRight)
      AR = value
    End Set
  End Property

  Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
    Get
      ' Builds a new list on each call, so adding to or removing from the result does not change
      ' RndvCyAc; each element must implement IAccessRightEntity or Cast fails when the list is
      ' built.
      Return RndvCyAc.Cast(Of IAccessRightEntity)().ToList()
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Short description text.
  ''' </summary>
  <Obsolete("Use the SHORT_DESC_COMPUTED or the SHORT_DESC_MAIN instead. This property remains only for backward compatibility.")>
  Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
    Get
      ' Delegate mode is chosen by whether UpdateLanguageInstanceDelegate is set, so the same
      ' instance can report different text once a delegate is attached or cleared.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return SHORT_DESC_COMPUTED
      Else
        Return SHORT_DESC_MAIN
      End If
    End Get
    Set(Value As String)
      ' Empty and whitespace-only input are both stored as Nothing, for example "   " reads back
      ' as Nothing, so blank and missing descriptions are never told apart.
      If String.IsNullOrWhiteSpace(Value) Then
        Value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Single requires exactly one "SHORT_DESC" entry among the localizable properties
        ' registered for "RndvCy"; a missing or duplicated entry throws before anything is stored.
        ' The delegate receives that metadata, the normalized value and this entity.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "SHORT_DESC"), Value, Me)
      Else
        SHORT_DESC_MAIN = Value
      End If
      ' Runs on both paths, so in delegate mode the getter immediately returns what was just
      ' written even though SHORT_DESC_MAIN is left unchanged.
      SHORT_DESC_COMPUTED = Value
    End Set
  End Property

  ''' <summary>
  ''' Description text.
  ''' </summary>
  <Obsolete("Use the DESCRIPTION_COMPUTED or the DESCRIPTION_MAIN instead. This property remains only for backward compatibility.")>
  Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
    Get
      ' Same mode switch as SHORT_DESC: the computed text is read while a language delegate is
      ' attached, the main text otherwise.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return DESCRIPTION_COMPUTED
      Else
        Return DESCRIPTION_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' The metadata lookup is keyed by the literal "DESCRIPTION"; renaming the property without
        ' renaming the metadata entry makes Single throw on every write in delegate mode.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
      Else
        DESCRIPTION_MAIN = value
      End If
      DESCRIPTION_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' Follows the SHORT_DESC pattern, with its own MAIN and COMPUTED backing pair and the metadata
  ''' name "VALID_SQC_RULE1".
  ''' </summary>
  <IgnoreTrack()>
  Public Property VALID_SQC_RULE1 As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALID_SQC_RULE1_COMPUTED
      Else
        Return VALID_SQC_RULE1_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' The name string must match the metadata entry exactly, so a copy-pasted rule setter that
        ' keeps the wrong number would write through to another rule's metadata.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "VALID_SQC_RULE1"), value, Me)
      Else
        VALID_SQC_RULE1_MAIN = value
      End If
      VALID_SQC_RULE1_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' Rules 2 to 7 repeat the rule 1 logic; each differs only in its metadata name and the pair of
  ''' backing properties it reads and writes.
  ''' </summary>
  <IgnoreTrack()>
  Public Property VALID_SQC_RULE2 As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALID_SQC_RULE2_COMPUTED
      Else
        Return VALID_SQC_RULE2_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "VALID_SQC_RULE2"), value, Me)
      Else
        VALID_SQC_RULE2_MAIN = value
      End If
      ' Updated whether or not a delegate is attached, keeping the computed text in step with the
      ' last value written through this property.
      VALID_SQC_RULE2_COMPUTED = value
    End Set
  End Property

  <IgnoreTrack()>
  Public Property VALID_SQC_RULE3 As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALID_SQC_RULE3_COMPUTED
      Else
        Return VALID_SQC_RULE3_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "VALID_SQC_RULE3"), value, Me)
      Else
        VALID_SQC_RULE3_MAIN = value
      End If
      ' As for the other rules, the computed value is refreshed on every set so the delegate-mode
      ' getter reflects the latest write.
      VALID_SQC_RULE3_COMPUTED = value
    End Set
  End Property

  <IgnoreTrack()>
  Public Property VALID_SQC_RULE4 As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALID_SQC_RULE4_COMPUTED
      Else
        Return VALID_SQC_RULE4_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "VALID_SQC_RULE4"), value, Me)
      Else
        VALID_SQC_RULE4_MAIN = value
      End If
      VALID_SQC_RULE4_COMPUTED = value
    End Set
  End Property

  <IgnoreTrack()>
  Public Property VALID_SQC_RULE5 As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALID_SQC_RULE5_COMPUTED
      Else
        Return VALID_SQC_RULE5_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "VALID_SQC_RULE5"), value, Me)
      Else
        VALID_SQC_RULE5_MAIN = value
      End If
      ' Written after the delegate call or the MAIN assignment, so if the delegate throws, the
      ' computed value stays at its previous content.
      VALID_SQC_RULE5_COMPUTED = value
    End Set
  End Property

  <IgnoreTrack()>
  Public Property VALID_SQC_RULE6 As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALID_SQC_RULE6_COMPUTED
      Else
        Return VALID_SQC_RULE6_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "VALID_SQC_RULE6"), value, Me)
      Else
        VALID_SQC_RULE6_MAIN = value
      End If
      VALID_SQC_RULE6_COMPUTED = value
    End Set
  End Property

  <IgnoreTrack()>
  Public Property VALID_SQC_RULE7 As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return VALID_SQC_RULE7_COMPUTED
      Else
        Return VALID_SQC_RULE7_MAIN
      End If
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCy").Single(Function(x) x.Name = "VALID_SQC_RULE7"), value, Me)
      Else
        VALID_SQC_RULE7_MAIN = value
      End If
      VALID_SQC_RULE7_COMPUTED = value
    End Set
  End Property

  Public Property AddLanguageInstanceDelegate As AddLanguageInstance
  ''' <summary>
  ''' Private interface view of the same delegate; setting it through IHasLanguageEntity has exactly
  ''' the same effect as setting AddLanguageInstanceDelegate.
  ''' </summary>
  <IgnoreSerialization()> Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Get
      Return _AddLanguageInstanceDelegate
    End Get
    Set(value As AddLanguageInstance)
      _AddLanguageInstanceDelegate = value
    End Set
  End Property

  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' Returns a fresh list on each call, so new language rows must go through
      ' AttachLanguageEntity rather than being added to this view.
      Return RndvCyLang.Cast(Of ILanguageEntity)().ToList()
    End Get
  End Property

  ''' <summary>
  ''' A Nothing argument is ignored without error.
  ''' </summary>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If aLangEntity IsNot Nothing Then
      ' The argument is converted to RndvCyLang on add, so it has to be an RndvCyLang instance;
      ' any other ILanguageEntity fails at run time.
      Me.RndvCyLang.Add(aLangEntity)
    End If
  End Sub

  ''' <summary>
  ''' CY and ID share the backing field _CY, so setting either one changes both, for example ID = 12
  ''' makes CY read 12.
  ''' </summary>
  Public Property CY As Decimal
  <EntityKey(1)> Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
    Get
      Return _CY
    End Get
    Set(value As Decimal)
      _CY = value
    End Set
  End Property

  Private _SHORT_DESC_COMPUTED As String
  ''' <summary>
  ''' The setter is Protected, so outside this class hierarchy the computed text can only change
  ''' through SHORT_DESC.
  ''' </summary>
  <Obsolete()> Public Property SHORT_DESC_COMPUTED As String
    Get
      Return _SHORT_DESC_COMPUTED
    End Get
    Protected Set(value As String)
      _SHORT_DESC_COMPUTED = value
    End Set
  End Property

  Private _SHORT_DESC_MAIN As String
  ''' <summary>
  ''' Holds the text written when no language delegate is set; in delegate mode SHORT_DESC neither
  ''' reads nor writes it.
  ''' </summary>
  <Obsolete()> Public Property SHORT_DESC_MAIN As String
    Get
      Return _SHORT_DESC_MAIN
    End Get
    Protected Set(value As String)
      _SHORT_DESC_MAIN = value
    End Set
  End Property

  Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION
  Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
  Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
  Private _DESCRIPTION_MAIN As String
  ''' <summary>
  ''' Read by DESCRIPTION only when no delegate is attached, and written by it only in that same
  ''' mode.
  ''' </summary>
  <Obsolete()> Public Property DESCRIPTION_MAIN As String
    Get
      Return _DESCRIPTION_MAIN
    End Get
    Protected Set(value As String)
      _DESCRIPTION_MAIN = value
    End Set
  End Property

  Private _DESCRIPTION_COMPUTED As String
  ''' <summary>
  ''' Kept equal to the last value set through DESCRIPTION, after whitespace-only input has been
  ''' turned into Nothing.
  ''' </summary>
  <Obsolete()> Public Property DESCRIPTION_COMPUTED As String
    Get
      Return _DESCRIPTION_COMPUTED
    End Get
    Protected Set(value As String)
      _DESCRIPTION_COMPUTED = value
    End Set
  End Property

  Public Property CONTEXT As Decimal
  Private _IS_TEMPLATE_STR As String
  ''' <summary>
  ''' Stored form of IS_TEMPLATE; only the enum property should be set from outside, since the
  ''' setter here is Protected.
  ''' </summary>
  <Obsolete()> Public Property IS_TEMPLATE_STR As String
    Get
      Return _IS_TEMPLATE_STR
    End Get
    Protected Set(value As String)
      _IS_TEMPLATE_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Converts the stored string on every read and writes the enum's description back on every set,
  ''' so the string is the only state and the enum is derived.
  ''' </summary>
  Property IS_TEMPLATE As NullableBool
    Get
      Return EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
    End Get
    Set(value As NullableBool)
      IS_TEMPLATE_STR = value.GetDescription()
    End Set
  End Property

  Public Property CHART_TITLE As String
  Public Property X_AXIS_TITLE As String
  Public Property Y_AXIS_TITLE As String
  Public Property Y_AXIS_UNIT As String
  Public Property X_LABEL As String
  Private _SORT_BY_X_STR As String
  <Obsolete()> Public Property SORT_BY_X_STR As String
    Get
      Return _SORT_BY_X_STR
    End Get
    Protected Set(value As String)
      _SORT_BY_X_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Same string-backed enum pattern as IS_TEMPLATE, stored in SORT_BY_X_STR.
  ''' </summary>
  Property SORT_BY_X As NullableBool
    Get
      Return EdmFunctions.ConvertNullableBool(SORT_BY_X_STR)
    End Get
    Set(value As NullableBool)
      SORT_BY_X_STR = value.GetDescription()
    End Set
  End Property

  Public Property DATAPOINT_CNT As Nullable(Of Decimal)
  Public Property DATAPOINT_UNIT As String
  Public Property XR_MEASUREMENTS As Nullable(Of Decimal)
  Public Property XR_MAX_CHARTS As Nullable(Of Decimal)
  Public Property ASSIGN_CF As String
  Public Property VALID_CF As String
  Public Property VISUAL_CF As String
  Private _VALID_SQC_RULE1_COMPUTED As String
  ''' <summary>
  ''' Computed half of the rule 1 pair; read by VALID_SQC_RULE1 while a language delegate is set.
  ''' </summary>
  <Obsolete()> Public Property VALID_SQC_RULE1_COMPUTED As String
    Get
      Return _VALID_SQC_RULE1_COMPUTED
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE1_COMPUTED = value
    End Set
  End Property

  Private _VALID_SQC_RULE1_MAIN As String
  ''' <summary>
  ''' Main half of the rule 1 pair; written by VALID_SQC_RULE1 only when no delegate is attached.
  ''' </summary>
  <Obsolete()> Public Property VALID_SQC_RULE1_MAIN As String
    Get
      Return _VALID_SQC_RULE1_MAIN
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE1_MAIN = value
    End Set
  End Property

  Private _VALID_SQC_RULE2_COMPUTED As String
  <Obsolete()> Public Property VALID_SQC_RULE2_COMPUTED As String
    Get
      Return _VALID_SQC_RULE2_COMPUTED
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE2_COMPUTED = value
    End Set
  End Property

  Private _VALID_SQC_RULE2_MAIN As String
  <Obsolete()> Public Property VALID_SQC_RULE2_MAIN As String
    Get
      Return _VALID_SQC_RULE2_MAIN
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE2_MAIN = value
    End Set
  End Property

  Private _VALID_SQC_RULE3_COMPUTED As String
  <Obsolete()> Public Property VALID_SQC_RULE3_COMPUTED As String
    Get
      Return _VALID_SQC_RULE3_COMPUTED
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE3_COMPUTED = value
    End Set
  End Property

  Private _VALID_SQC_RULE3_MAIN As String
  <Obsolete()> Public Property VALID_SQC_RULE3_MAIN As String
    Get
      Return _VALID_SQC_RULE3_MAIN
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE3_MAIN = value
    End Set
  End Property

  Private _VALID_SQC_RULE4_COMPUTED As String
  <Obsolete()> Public Property VALID_SQC_RULE4_COMPUTED As String
    Get
      Return _VALID_SQC_RULE4_COMPUTED
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE4_COMPUTED = value
    End Set
  End Property

  Private _VALID_SQC_RULE4_MAIN As String
  <Obsolete()> Public Property VALID_SQC_RULE4_MAIN As String
    Get
      Return _VALID_SQC_RULE4_MAIN
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE4_MAIN = value
    End Set
  End Property

  Private _VALID_SQC_RULE5_COMPUTED As String
  <Obsolete()> Public Property VALID_SQC_RULE5_COMPUTED As String
    Get
      Return _VALID_SQC_RULE5_COMPUTED
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE5_COMPUTED = value
    End Set
  End Property

  Private _VALID_SQC_RULE5_MAIN As String
  <Obsolete()> Public Property VALID_SQC_RULE5_MAIN As String
    Get
      Return _VALID_SQC_RULE5_MAIN
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE5_MAIN = value
    End Set
  End Property

  Private _VALID_SQC_RULE6_COMPUTED As String
  <Obsolete()> Public Property VALID_SQC_RULE6_COMPUTED As String
    Get
      Return _VALID_SQC_RULE6_COMPUTED
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE6_COMPUTED = value
    End Set
  End Property

  Private _VALID_SQC_RULE6_MAIN As String
  <Obsolete()> Public Property VALID_SQC_RULE6_MAIN As String
    Get
      Return _VALID_SQC_RULE6_MAIN
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE6_MAIN = value
    End Set
  End Property

  Private _VALID_SQC_RULE7_COMPUTED As String
  <Obsolete()> Public Property VALID_SQC_RULE7_COMPUTED As String
    Get
      Return _VALID_SQC_RULE7_COMPUTED
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE7_COMPUTED = value
    End Set
  End Property

  Private _VALID_SQC_RULE7_MAIN As String
  <Obsolete()> Public Property VALID_SQC_RULE7_MAIN As String
    Get
      Return _VALID_SQC_RULE7_MAIN
    End Get
    Protected Set(value As String)
      _VALID_SQC_RULE7_MAIN = value
    End Set
  End Property

  Public Property CH_LC As Nullable(Of Decimal)
  Public Property CH_LC_VERSION As Nullable(Of Decimal)
  Public Property CH_UC As String
  Private _INHERIT_AU_STR As String
  ''' <summary>
  ''' Stored form of INHERIT_AU; converted with ConvertThreeState rather than the nullable-bool
  ''' converter used by the other flags.
  ''' </summary>
  <Obsolete()> Public Property INHERIT_AU_STR As String
    Get
      Return _INHERIT_AU_STR
    End Get
    Protected Set(value As String)
      _INHERIT_AU_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Three-state enum derived from INHERIT_AU_STR on each read; setting it replaces the string with
  ''' the enum's description.
  ''' </summary>
  Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
    Get
      Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
    End Get
    Set(value As ThreeState)
      INHERIT_AU_STR = value.GetDescription()
    End Set
  End Property

  Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
  Public Property CY_CLASS As String
  Private _LOG_HS_STR As String
  <Obsolete()> Public Property LOG_HS_STR As String
    Get
      Return _LOG_HS_STR
    End Get
    Protected Set(value As String)
      _LOG_HS_STR = value
    End Set
  End Property

  ''' <summary>
  ''' History-logging flag kept as a string and converted on every access like the other
  ''' NullableBool properties.
  ''' </summary>
  Property LOG_HS As NullableBool
    Get
      Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(value As NullableBool)
      LOG_HS_STR = value.GetDescription()
    End Set
  End Property

  Private _ALLOW_MODIFY_STR As String
  <Obsolete()> Public Property ALLOW_MODIFY_STR As String
    Get
      Return _ALLOW_MODIFY_STR
    End Get
    Protected Set(value As String)
      _ALLOW_MODIFY_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Lifecycle modification setting derived from ALLOW_MODIFY_STR through ConvertAllowModify on
  ''' each read.
  ''' </summary>
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription()
    End Set
  End Property

  Private _ACTIVE_STR As String
  <Obsolete()> Public Property ACTIVE_STR As String
    Get
      Return _ACTIVE_STR
    End Get
    Protected Set(value As String)
      _ACTIVE_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Implements IDeactivatableEntity; the state lives in ACTIVE_STR, so code that sets ACTIVE_STR
  ''' and code that sets ACTIVE change the same value.
  ''' </summary>
  Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
    Get
      Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription()
    End Set
  End Property

  Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
  Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
  Public Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS
  Private _AR_STR As String
  <Obsolete()> Public Property AR_STR As String
    Get
      Return _AR_STR
    End Get
    Protected Set(value As String)
      _AR_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Public source of the private AccessRight interface member; both read and write AR_STR through
  ''' the access-right converter and GetDescription.
  ''' </summary>
  Public Property AR As RnD.Common.Enums.AccessRight
    Get
      Return EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As RnD.Common.Enums.AccessRight)
      AR_STR = value.GetDescription()
    End Set
  End Property

  ''' <summary>
  ''' Implements IEntityWithUniqueId, which is not listed on the class itself, so it is reached
  ''' through one of the listed interfaces that inherits it.
  ''' </summary>
  Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID
  Private _TRANSFERRED_STR As String
  <Obsolete()> Public Property TRANSFERRED_STR As String
    Get
      Return _TRANSFERRED_STR
    End Get
    Protected Set(value As String)
      _TRANSFERRED_STR = value
    End Set
  End Property

  ''' <summary>
  ''' ITransferableEntity is likewise reached through an inherited interface; the value is stored in
  ''' TRANSFERRED_STR.
  ''' </summary>
  Public Property TRANSFERRED As RnD.Common.Enums.NullableBool Implements ITransferableEntity.TRANSFERRED
    Get
      Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
    End Get
    Set(value As RnD.Common.Enums.NullableBool)
      TRANSFERRED_STR = value.GetDescription()
    End Set
  End Property

  ''' <summary>
  ''' Created lazily and then cached, so every call returns the same list and entries appended by
  ''' callers persist on the instance.
  ''' </summary>
  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      If mLifeCycleEvaluationPath Is Nothing Then
        mLifeCycleEvaluationPath = New List(Of Decimal?)()
      End If
      Return mLifeCycleEvaluationPath
    End Get
  End Property


  Private Property mWHAT As String

  ''' <summary>
  ''' Once the value equals the description of What.CREATED it can no longer be changed: setting
  ''' CREATED and then another value leaves CREATED in place.
  ''' </summary>
  Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' The guard checks the current value, not the new one, so any value may be written until
      ' CREATED has been stored.
      If mWHAT <> RnD.Common.Enums.What.CREATED.GetDescription() Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  ''' <summary>
  ''' Set to True by the constructor, so history is enabled unless a caller turns it off.
  ''' </summary>
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  ''' <summary>
  ''' The entity is its own auditable object, so audit code reaches these same WHAT, TR_SEQ and
  ''' EV_SEQ properties.
  ''' </summary>
  ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property


#Region "Navigation properties"

  Public Overridable Property RndvSs As RndvSs
  Public Overridable Property RndvLc As RndvLc
  ''' <summary>
  ''' Marked as the access-right object and read by AccessRights; it holds the entries that the
  ''' interface exposes.
  ''' </summary>
  <AccessRightObject()> Public Overridable Property RndvCyAc As ICollection(Of RndvCyAc)
  Public Overridable Property RndvContext As RndvContext
  Public Overridable Property RndvPrCy As ICollection(Of RndvPrCy)
  Public Overridable Property RndvCyStyle As ICollection(Of RndvCyStyle)
  Public Overridable Property RndvChs As ICollection(Of RndvCh)
  Public Overridable Property RndvCyAu As ICollection(Of RndvCyAu)
  ''' <summary>
  ''' Backing collection for LanguageView and the target of AttachLanguageEntity.
  ''' </summary>
  Public Overridable Property RndvCyLang As ICollection(Of RndvCyLang)

#End Region

  ''' <summary>
  ''' Text form is produced by RnDConnection.GetStringFunction rather than by the fields of this
  ''' class.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

' Entity class for the EF model layer, holding scalar columns, localizable text, flag columns and
' many navigation collections, together with the glue for the common interfaces it implements.
' Flag-like values are stored only as strings in the *_STR properties and are exposed as enums,
' which are converted on every read and write. SHORT_DESC, DESCRIPTION and DSP_TITLE go through a
' language delegate when one is set and otherwise into the *_MAIN store, while the *_COMPUTED copy
' takes every value set. Several interface members are aliases over other members: ID over IP,
' AccessRight over AR, UpdateLanguageInstanceDelegate over AddLanguageInstanceDelegate, and
' AuditableEntity over the instance itself.
Imports RnD.Common.MetaData

<RnD.Model.EF.Attributes.ObjectType(RnD.Common.Enums.ObjectType.InfoProfile, 23), RnD.Model.EF.Attributes.HistoryTable(GetType(RndvIpHs)), RnD.Model.EF.Attributes.HistoryDetails(GetType(RndvIpHsDetails))>
Partial Public Class RndvIp
  Inherits BaseEntity
  Implements RnD.Common.Interfaces.IEntityWithAccessRights,
             RnD.Common.Interfaces.IHasLanguageEntity,
             RnD.Common.Interfaces.IHasDescriptions,
             RnD.Common.Interfaces.IEntityWithLifecycle,
             RnD.Common.History.IAuditable,
             RnD.Common.Interfaces.IHasAuditableEntity,
             RnD.Common.Interfaces.IEntityWithAttributes,
             RnD.Common.Interfaces.IConfigurationalEntityWithVersioning,
             RnD.Common.Interfaces.IDeactivatableEntity,
             RnD.Common.Interfaces.ITransferableEntityWithVersioning,
             RnD.Common.Interfaces.IHasSequence,
             RnD.Common.Interfaces.IEntityWithEffectiveDates,
             RnD.Common.Interfaces.IConfEntityWithNumericId,
             RnD.Common.Interfaces.IStatusChangingEntity,
             RnD.Common.Interfaces.IStatusChangingConfigurationEntity,
             RnD.Common.Interfaces.IAssignableToWorkspace,
             RnD.Common.Interfaces.IEntityWithLastComment

  ''' <summary>
  ''' A new instance gets an empty HashSet for every collection navigation, so children can be added
  ''' before the entity is loaded or saved. History recording starts enabled. The lifecycle path is
  ''' left Nothing so that LifeCycleEvaluationPath builds it on first use.
  ''' </summary>
  Public Sub New()
      mLifeCycleEvaluationPath = Nothing
      EnableHistory = True
      Me.RndvRtIp = New HashSet(Of RndvRtIp)
      Me.RndvStIp = New HashSet(Of RndvStIp)
      Me.RndvRqIc = New HashSet(Of RndvRqIc)
      Me.RndvScIc = New HashSet(Of RndvScIc)
      Me.RndvIpIe = New HashSet(Of RndvIpIe)
      Me.RndvIpAc = New HashSet(Of RndvIpAc)
      Me.RndvPtCellIp = New HashSet(Of RndvPtCellIp)
      Me.RndvPtIp = New HashSet(Of RndvPtIp)
      Me.RndvWsIc = New HashSet(Of RndvWsIc)
      Me.RndvPlIc = New HashSet(Of RndvPlIc)
      Me.RndvIpAu = New HashSet(Of RndvIpAu)
      Me.RndvStIpAu = New HashSet(Of RndvStIpAu)
      Me.RndvRtIpAu = New HashSet(Of RndvRtIpAu)
      Me.RndvIpLang = New HashSet(Of RndvIpLang)
      Me.RndvWfTpIp = New HashSet(Of RndvWfTpIp)
      Me.RndvFrIp = New HashSet(Of RndvFrIp)
      Me.RndvEnIc = New HashSet(Of RndvEnIc)
      Me.RndvSchEvIc = New HashSet(Of RndvSchEvIc)
      Me.RndvIpIeFormula = New HashSet(Of RndvIpIeFormula)
      Me.RndvIpIePs = New HashSet(Of RndvIpIePs)
      Me.RndvIpIePsAu = New HashSet(Of RndvIpIePsAu)
      Me.RndvIpIePsDa = New HashSet(Of RndvIpIePsDa)
  End Sub

  ''' <summary>
  ''' Private interface implementation that forwards to AR, so every read and write passes through
  ''' the AR_STR string conversion.
  ''' </summary>
  Private Property AccessRight() As RnD.Common.Enums.AccessRight Implements RnD.Common.Interfaces.IEntityWithAccessRights.AccessRight
      Get
          Return AR
      End Get
      Set(ByVal value As RnD.Common.Enums.AccessRight)
          AR = value
      End Set
  End Property

  Private ReadOnly Property AccessRights() As IEnumerable(Of RnD.Common.Interfaces.IAccessRightEntity) Implements RnD.Common.Interfaces.IEntityWithAccessRights.AccessRights
      Get
          ' ToList returns a new list, so adding to or removing from the result does not change
          ' RndvIpAc.
          Return Me.RndvIpAc.Cast(Of RnD.Common.Interfaces.IAccessRightEntity)().ToList()
      End Get
  End Property

  ''' <summary>
  ''' With no language delegate, reads and writes use SHORT_DESC_MAIN. Once a delegate is set,
  ''' writes go to the delegate and reads return SHORT_DESC_COMPUTED, which the setter also updates.
  ''' </summary>
  Property SHORT_DESC() As String Implements RnD.Common.Interfaces.IHasDescriptions.SHORT_DESC
      Get
          If UpdateLanguageInstanceDelegate IsNot Nothing Then
              Return SHORT_DESC_COMPUTED
          End If
          Return SHORT_DESC_MAIN
      End Get
      Set(ByVal value As String)
          ' Blank input is normalized, so both "" and "   " are stored as Nothing rather than as
          ' empty text.
          If String.IsNullOrWhiteSpace(value) Then
              value = Nothing
          End If
          If UpdateLanguageInstanceDelegate IsNot Nothing Then
              ' The delegate receives the metadata entry for this property, the new value and this
              ' entity. Single throws if the cached metadata for "RndvIp" has no entry, or more
              ' than one entry, named SHORT_DESC.
              UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIp").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
          Else
              SHORT_DESC_MAIN = value
          End If
          ' Set in both branches so that a read in delegate mode returns the value just written.
          ' In delegate mode SHORT_DESC_MAIN keeps its old value.
          SHORT_DESC_COMPUTED = value
      End Set
  End Property

  ''' <summary>
  ''' Uses the same delegate-or-main pattern and blank-to-Nothing rule as SHORT_DESC, with
  ''' DESCRIPTION_MAIN and DESCRIPTION_COMPUTED as the stores.
  ''' </summary>
  Property DESCRIPTION() As String Implements RnD.Common.Interfaces.IHasDescriptions.DESCRIPTION
      Get
          If UpdateLanguageInstanceDelegate IsNot Nothing Then
              Return DESCRIPTION_COMPUTED
          End If
          Return DESCRIPTION_MAIN
      End Get
      Set(ByVal value As String)
          If String.IsNullOrWhiteSpace(value) Then
              value = Nothing
          End If
          If UpdateLanguageInstanceDelegate IsNot Nothing Then
              UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
          Else
              DESCRIPTION_MAIN = value
          End If
          DESCRIPTION_COMPUTED = value
      End Set
  End Property

  ''' <summary>
  ''' Follows the same pattern as SHORT_DESC with the DSP_TITLE stores. It is the only one of the
  ''' three localizable properties that carries IgnoreTrack.
  ''' </summary>
  <RnD.Model.EF.Attributes.IgnoreTrack()>
  Property [DSP_TITLE]() As String
      Get
          If UpdateLanguageInstanceDelegate IsNot Nothing Then
              Return DSP_TITLE_COMPUTED
          End If
          Return DSP_TITLE_MAIN
      End Get
      Set(ByVal value As String)
          If String.IsNullOrWhiteSpace(value) Then
              value = Nothing
          End If
          If UpdateLanguageInstanceDelegate IsNot Nothing Then
              UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvIp").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
          Else
              DSP_TITLE_MAIN = value
          End If
          DSP_TITLE_COMPUTED = value
      End Set
  End Property

  ''' <summary>
  ''' The setter of UpdateLanguageInstanceDelegate writes this auto-property's backing field, so
  ''' setting either name changes both. A non-Nothing value switches all three localizable
  ''' properties to delegate mode.
  ''' </summary>
  Public Property AddLanguageInstanceDelegate As RnD.Common.Interfaces.AddLanguageInstance
  <RnD.Model.EF.Attributes.IgnoreSerialization()>
  Private Property UpdateLanguageInstanceDelegate() As RnD.Common.Interfaces.AddLanguageInstance Implements RnD.Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
      Get
          Return _AddLanguageInstanceDelegate
      End Get
      Set(ByVal value As RnD.Common.Interfaces.AddLanguageInstance)
          _AddLanguageInstanceDelegate = value
      End Set
  End Property

  Friend ReadOnly Property LanguageView() As ICollection(Of RnD.Common.Interfaces.ILanguageEntity) Implements RnD.Common.Interfaces.IHasLanguageEntity.LanguageView
      Get
          ' Builds a new list each time; attach language rows through AttachLanguageEntity, not
          ' through this result.
          Return Me.RndvIpLang.Cast(Of RnD.Common.Interfaces.ILanguageEntity)().ToList()
      End Get
  End Property

  Friend Sub AttachLanguageEntity(ByVal aLangEntity As RnD.Common.Interfaces.ILanguageEntity) Implements RnD.Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
      ' A Nothing argument is ignored. Any entity that is not an RndvIpLang fails in the CType
      ' cast with an InvalidCastException.
      If aLangEntity IsNot Nothing Then
          ' While the collection is still the HashSet created in the constructor, an item equal to
          ' one already present is not added again.
          Me.RndvIpLang.Add(CType(aLangEntity, RndvIpLang))
      End If
  End Sub

  ''' <summary>
  ''' ID reads and writes this auto-property's backing field, so ID and IP always hold the same
  ''' value.
  ''' </summary>
  Public Property IP As Decimal
  <RnD.Model.EF.Attributes.EntityKey(1)>
  Property [ID]() As Decimal Implements RnD.Common.Interfaces.IConfEntityWithNumericId.ID
      Get
          Return _IP
      End Get
      Set(ByVal value As Decimal)
          _IP = value
      End Set
  End Property

  Public Property VERSION As Decimal Implements RnD.Common.Interfaces.IConfigurationalEntityWithVersioning.VERSION

  Public Property EFFECTIVE_FROM As DateTimeOffset? Implements RnD.Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_FROM

  Public Property EFFECTIVE_TILL As DateTimeOffset? Implements RnD.Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_TILL

  ''' <summary>
  ''' The setter is Protected, so outside code changes this copy only through the DESCRIPTION
  ''' setter.
  ''' </summary>
  Private _DESCRIPTION_COMPUTED As String
  <Obsolete()>
  Public Property DESCRIPTION_COMPUTED() As String
      Get
          Return _DESCRIPTION_COMPUTED
      End Get
      Protected Set(ByVal value As String)
          _DESCRIPTION_COMPUTED = value
      End Set
  End Property

  ''' <summary>
  ''' Holds the description only while no language delegate is set; in delegate mode the DESCRIPTION
  ''' setter leaves it unchanged.
  ''' </summary>
  Private _DESCRIPTION_MAIN As String
  <Obsolete()>
  Public Property DESCRIPTION_MAIN() As String
      Get
          Return _DESCRIPTION_MAIN
      End Get
      Protected Set(ByVal value As String)
          _DESCRIPTION_MAIN = value
      End Set
  End Property

  Public Property WINSIZE_X As Decimal

  Public Property WINSIZE_Y As Decimal

  ''' <summary>
  ''' The stored string form of IS_TEMPLATE; the enum property below is computed from it on each
  ''' read.
  ''' </summary>
  Private _IS_TEMPLATE_STR As String
  <Obsolete()>
  Public Property IS_TEMPLATE_STR() As String
      Get
          Return _IS_TEMPLATE_STR
      End Get
      Protected Set(ByVal value As String)
          _IS_TEMPLATE_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Reads convert IS_TEMPLATE_STR with ConvertNullableBool, and writes store the enum's
  ''' description text. The string therefore holds whatever GetDescription returns for the value
  ''' set.
  ''' </summary>
  Public Property IS_TEMPLATE() As RnD.Common.Enums.NullableBool
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.NullableBool)
          IS_TEMPLATE_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Public Property SC_LC As Decimal?

  Public Property SC_LC_VERSION As Decimal?

  Private _INHERIT_AU_STR As String
  <Obsolete()>
  Public Property INHERIT_AU_STR() As String
      Get
          Return _INHERIT_AU_STR
      End Get
      Protected Set(ByVal value As String)
          _INHERIT_AU_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Uses the same string-backed pattern as IS_TEMPLATE but with ThreeState, and serves the
  ''' IEntityWithAttributes contract.
  ''' </summary>
  Public Property INHERIT_AU() As RnD.Common.Enums.ThreeState Implements RnD.Common.Interfaces.IEntityWithAttributes.INHERIT_AU
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.ThreeState)
          INHERIT_AU_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Public Property LAST_COMMENT As String Implements RnD.Common.Interfaces.IEntityWithLastComment.LAST_COMMENT

  Public Property IP_CLASS As String

  Public Property LC As Decimal? Implements RnD.Common.Interfaces.IEntityWithLifecycle.LC

  Public Property LC_VERSION As Decimal? Implements RnD.Common.Interfaces.IEntityWithLifecycle.LC_VERSION

  Public Property SS As Decimal? Implements RnD.Common.Interfaces.IStatusChangingEntity.SS

  Public Property IMG_LINK As String

  Private _SHORT_DESC_COMPUTED As String
  <Obsolete()>
  Public Property SHORT_DESC_COMPUTED() As String
      Get
          Return _SHORT_DESC_COMPUTED
      End Get
      Protected Set(ByVal value As String)
          _SHORT_DESC_COMPUTED = value
      End Set
  End Property

  Private _SHORT_DESC_MAIN As String
  <Obsolete()>
  Public Property SHORT_DESC_MAIN() As String
      Get
          Return _SHORT_DESC_MAIN
      End Get
      Protected Set(ByVal value As String)
          _SHORT_DESC_MAIN = value
      End Set
  End Property

  Private _IS_PROTECTED_STR As String
  <Obsolete()>
  Public Property IS_PROTECTED_STR() As String
      Get
          Return _IS_PROTECTED_STR
      End Get
      Protected Set(ByVal value As String)
          _IS_PROTECTED_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Uses the ThreeState string-backed pattern over IS_PROTECTED_STR.
  ''' </summary>
  Public Property IS_PROTECTED() As RnD.Common.Enums.ThreeState
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.ThreeState)
          IS_PROTECTED_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Private _HIDDEN_STR As String
  <Obsolete()>
  Public Property HIDDEN_STR() As String
      Get
          Return _HIDDEN_STR
      End Get
      Protected Set(ByVal value As String)
          _HIDDEN_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Uses the ThreeState string-backed pattern over HIDDEN_STR.
  ''' </summary>
  Public Property HIDDEN() As RnD.Common.Enums.ThreeState
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.ThreeState)
          HIDDEN_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Private _LOG_HS_STR As String
  <Obsolete()>
  Public Property LOG_HS_STR() As String
      Get
          Return _LOG_HS_STR
      End Get
      Protected Set(ByVal value As String)
          _LOG_HS_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Uses the NullableBool string-backed pattern over LOG_HS_STR.
  ''' </summary>
  Public Property LOG_HS() As RnD.Common.Enums.NullableBool
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.NullableBool)
          LOG_HS_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Private _ALLOW_MODIFY_STR As String
  <Obsolete()>
  Public Property ALLOW_MODIFY_STR() As String
      Get
          Return _ALLOW_MODIFY_STR
      End Get
      Protected Set(ByVal value As String)
          _ALLOW_MODIFY_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Converted through ConvertAllowModify rather than the bool or three-state converters. It is
  ''' part of the IEntityWithLifecycle contract together with LC and LC_VERSION.
  ''' </summary>
  Public Property ALLOW_MODIFY() As RnD.Common.Enums.AllowModify Implements RnD.Common.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.AllowModify)
          ALLOW_MODIFY_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Private _ACTIVE_STR As String
  <Obsolete()>
  Public Property ACTIVE_STR() As String
      Get
          Return _ACTIVE_STR
      End Get
      Protected Set(ByVal value As String)
          _ACTIVE_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Implements IDeactivatableEntity.ACTIVE over ACTIVE_STR using the NullableBool converter.
  ''' </summary>
  Public Property ACTIVE() As RnD.Common.Enums.NullableBool Implements RnD.Common.Interfaces.IDeactivatableEntity.ACTIVE
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.NullableBool)
          ACTIVE_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Private _AR_STR As String
  <Obsolete()>
  Public Property AR_STR() As String
      Get
          Return _AR_STR
      End Get
      Protected Set(ByVal value As String)
          _AR_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Stored in AR_STR and also read and written through the private AccessRight interface alias.
  ''' </summary>
  Public Property AR() As RnD.Common.Enums.AccessRight
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.AccessRight)
          AR_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Private _TRANSFERRED_STR As String
  <Obsolete()>
  Public Property TRANSFERRED_STR() As String
      Get
          Return _TRANSFERRED_STR
      End Get
      Protected Set(ByVal value As String)
          _TRANSFERRED_STR = value
      End Set
  End Property

  ''' <summary>
  ''' Implements ITransferableEntityWithVersioning.TRANSFERRED over TRANSFERRED_STR using the
  ''' NullableBool converter.
  ''' </summary>
  Public Property TRANSFERRED() As RnD.Common.Enums.NullableBool Implements RnD.Common.Interfaces.ITransferableEntityWithVersioning.TRANSFERRED
      Get
          Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
      End Get
      Set(ByVal value As RnD.Common.Enums.NullableBool)
          TRANSFERRED_STR = RnD.Common.Enums.EnumExtensions.GetDescription(value)
      End Set
  End Property

  Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

  Private _DSP_TITLE_COMPUTED As String
  <Obsolete()>
  Public Property DSP_TITLE_COMPUTED() As String
      Get
          Return _DSP_TITLE_COMPUTED
      End Get
      Protected Set(ByVal value As String)
          _DSP_TITLE_COMPUTED = value
      End Set
  End Property

  Private _DSP_TITLE_MAIN As String
  <Obsolete()>
  Public Property DSP_TITLE_MAIN() As String
      Get
          Return _DSP_TITLE_MAIN
      End Get
      Protected Set(ByVal value As String)
          _DSP_TITLE_MAIN = value
      End Set
  End Property

  ''' <summary>
  ''' The list is created on first access and the same instance is returned afterwards, so items
  ''' callers add to it persist on the entity.
  ''' </summary>
  Friend ReadOnly Property LifeCycleEvaluationPath() As List(Of Decimal?) Implements RnD.Common.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
      Get
          If mLifeCycleEvaluationPath Is Nothing Then
              mLifeCycleEvaluationPath = New List(Of Decimal?)
          End If
          Return mLifeCycleEvaluationPath
      End Get
  End Property

  Private Property mWHAT As String

  ''' <summary>
  ''' Once WHAT holds the description of What.Delete, the setter ignores every later value, so a
  ''' deletion mark cannot be overwritten.
  ''' </summary>
  Public Property WHAT() As String Implements RnD.Common.History.IAuditable.WHAT
      Get
          Return mWHAT
      End Get
      Set(ByVal value As String)
          ' For example, after WHAT is set to the Delete description, setting it to any other
          ' value leaves the Delete description in place.
          If mWHAT <> RnD.Common.Enums.EnumExtensions.GetDescription(RnD.Common.Enums.What.Delete) Then
              mWHAT = value
          End If
      End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ

  Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ

  ''' <summary>
  ''' Starts as True from the constructor; callers can switch history off for a single instance.
  ''' </summary>
  Public Property EnableHistory As Boolean Implements RnD.Common.History.IAuditable.EnableHistory

  ''' <summary>
  ''' Returns this instance, so the entity is its own auditable record for IHasAuditableEntity
  ''' consumers.
  ''' </summary>
  Public ReadOnly Property AuditableEntity() As RnD.Common.History.IAuditable Implements RnD.Common.Interfaces.IHasAuditableEntity.AuditableEntity
      Get
          Return Me
      End Get
  End Property

  ''' <summary>
  ''' The navigation properties are Overridable, which lets Entity Framework proxies override them.
  ''' The constructor's HashSets are replaced by whatever collections EF assigns.
  ''' </summary>
  Public Overridable Property RndvRtIp As ICollection(Of RndvRtIp)

  Public Overridable Property RndvStIp As ICollection(Of RndvStIp)

  Public Overridable Property RndvRqIc As ICollection(Of RndvRqIc)

  Public Overridable Property RndvScIc As ICollection(Of RndvScIc)

  Public Overridable Property RndvIpIe As ICollection(Of RndvIpIe)

  ''' <summary>
  ''' Marked with AccessRightObject; the AccessRights property exposes these rows as
  ''' IAccessRightEntity.
  ''' </summary>
  <RnD.Model.EF.Attributes.AccessRightObject()>
  Public Overridable Property RndvIpAc As ICollection(Of RndvIpAc)

  ''' <summary>
  ''' Single-reference navigations are not set in the constructor, so RndvSs and RndvLc stay Nothing
  ''' until they are assigned or loaded.
  ''' </summary>
  Public Overridable Property RndvSs As RndvSs

  Public Overridable Property RndvLc As RndvLc

  Public Overridable Property RndvPtCellIp As ICollection(Of RndvPtCellIp)

  Public Overridable Property RndvPtIp As ICollection(Of RndvPtIp)

  Public Overridable Property RndvWsIc As ICollection(Of RndvWsIc)

  Public Overridable Property RndvPlIc As ICollection(Of RndvPlIc)

  Public Overridable Property RndvIpAu As ICollection(Of RndvIpAu)

  Public Overridable Property RndvStIpAu As ICollection(Of RndvStIpAu)

  Public Overridable Property RndvRtIpAu As ICollection(Of RndvRtIpAu)

  ''' <summary>
  ''' The backing collection for LanguageView and the target of AttachLanguageEntity.
  ''' </summary>
  Public Overridable Property RndvIpLang As ICollection(Of RndvIpLang)

  Public Overridable Property RndvWfTpIp As ICollection(Of RndvWfTpIp)

  Public Overridable Property RndvFrIp As ICollection(Of RndvFrIp)

  Public Overridable Property RndvEnIc As ICollection(Of RndvEnIc)

  Public Overridable Property RndvSchEvIc As ICollection(Of RndvSchEvIc)

  Public Overridable Property RndvIpIeFormula As ICollection(Of RndvIpIeFormula)

  Public Overridable Property RndvIpIePs As ICollection(Of RndvIpIePs)

  Public Overridable Property RndvIpIePsAu As ICollection(Of RndvIpIePsAu)

  Public Overridable Property RndvIpIePsDa As ICollection(Of RndvIpIePsDa)

  ''' <summary>
  ''' The text form is produced by RnDConnection.GetStringFunction for this entity rather than built
  ''' from its own fields.
  ''' </summary>
  Public Overrides Function ToString() As String
      Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

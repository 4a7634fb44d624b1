' Represents one info card record tied to an `RndvEn` parent, with a composite key made of `EN`,
' `IC` and `ICNODE`. The info card interface is implemented through private explicit properties.
' Most forward to the public columns, and some return fixed values and ignore writes.
' `DESCRIPTION` and `IC_SHORT_DESC` are localizable: when the model has set a language delegate,
' writes go through it and reads come from the `_COMPUTED` copy; otherwise both use the `_MAIN`
' column. Flag-like columns are stored as strings in the `*_STR` properties and exposed as enums,
' converted on each read and write.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.MetaData
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.Extensions
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<ObjectType(ObjectType.EnquiryInfoCard, 13)>
<HistoryTable(GetType(RndvEnIcHs))>
<HistoryDetails(GetType(RndvEnIcHsDetails))>
Public Class RndvEnIc
  Inherits BaseEntity
  Implements IEventRules
  Implements IInfoCardEntity
  Implements IEntityWithAccessRights
  Implements IHasLanguageEntity
  Implements IEntityWithLifecycle
  Implements IAuditable
  Implements IHasAuditableEntity
  Implements IDeactivatableEntity
  Implements IStatusChangingEntity
  Implements IEntityWithLastComment
  Implements IHasNodeNumber

  ''' <summary>
  ''' Fills every child collection with an empty `HashSet`, so a new entity can have children added
  ''' before any load. History starts enabled, and the lifecycle path is left `Nothing` until it is
  ''' first read.
  ''' </summary>
  Public Sub New()
    mLifeCycleEvaluationPath = Nothing
    EnableHistory = True
    Me.RndvEnIcAc = New HashSet(Of RndvEnIcAc)
    Me.RndvEnIcLang = New HashSet(Of RndvEnIcLang)
    Me.RndvEnIi = New HashSet(Of RndvEnIi)
    Me.RndvEnIcAu = New HashSet(Of RndvEnIcAu)

  End Sub
  Private Property DESCRIPTION_INFOCARD As String Implements IInfoCardEntity.DESCRIPTION
    Get
      Return DESCRIPTION
    End Get
    Set(value As String)
      DESCRIPTION = value
    End Set
  End Property
  ''' <summary>
  ''' The display title always mirrors `DESCRIPTION`, and its setter discards the value, so the
  ''' title can only change by changing `DESCRIPTION`.
  ''' </summary>
  Private Property DSP_TITLE As String Implements IInfoCardEntity.DSP_TITLE
    Get
      Return DESCRIPTION
    End Get
    Set(value As String)
    End Set
  End Property
  Private Property IC_SHORT_DESC_INFOCARD As String Implements IInfoCardEntity.IC_SHORT_DESC
    Get
      Return IC_SHORT_DESC
    End Get
    Set(value As String)
      IC_SHORT_DESC = value
    End Set
  End Property
  Private Property LOG_HS_INFOCARD As NullableBool Implements IInfoCardEntity.LOG_HS
    Get
      Return LOG_HS
    End Get
    Set(value As NullableBool)
      LOG_HS = value
    End Set
  End Property
  ''' <summary>
  ''' Always reports `Nothing`, and assignments are dropped, so nothing about manual addition is
  ''' kept on this entity.
  ''' </summary>
  Private Property MANUALLY_ADDED As NullableBool Implements IInfoCardEntity.MANUALLY_ADDED
    Get
      Return Nothing
    End Get
    Set(value As NullableBool)
    End Set
  End Property

  Private Property HIDDEN_INFOCARD As ThreeState Implements IInfoCardEntity.HIDDEN
    Get
      Return HIDDEN
    End Get
    Set(value As ThreeState)
      HIDDEN = value
    End Set
  End Property
  Private Property IS_PROTECTED_INFOCARD As ThreeState Implements IInfoCardEntity.IS_PROTECTED
    Get
      Return IS_PROTECTED
    End Get
    Set(value As ThreeState)
      IS_PROTECTED = value
    End Set
  End Property
  Private Property WINSIZE_Y_INFOCARD As Decimal Implements IInfoCardEntity.WINSIZE_Y
    Get
      Return WINSIZE_Y
    End Get
    Set(value As Decimal)
      WINSIZE_Y = value
    End Set
  End Property
  Private Property WINSIZE_X_INFOCARD As Decimal Implements IInfoCardEntity.WINSIZE_X
    Get
      Return WINSIZE_X
    End Get
    Set(value As Decimal)
      WINSIZE_X = value
    End Set
  End Property
  ''' <summary>
  ''' The class is fixed to "EN" for every instance, and the empty setter means callers cannot
  ''' override it.
  ''' </summary>
  Private Property IC_CLASS_INFOCARD As String Implements IInfoCardEntity.IC_CLASS
    Get
      Return "EN"
    End Get
    Set(value As String)

    End Set
  End Property

  ''' <summary>
  ''' Both execution dates always read as `Nothing`, and their setters discard input, so these dates
  ''' are never stored for this entity.
  ''' </summary>
  Private Property EXEC_START_DATE_INFOCARD As DateTimeOffset? Implements IInfoCardEntity.EXEC_START_DATE
    Get
      Return Nothing
    End Get
    Set(value As DateTimeOffset?)

    End Set
  End Property
  Private Property EXEC_END_DATE_INFOCARD As DateTimeOffset? Implements IInfoCardEntity.EXEC_END_DATE
    Get
      Return Nothing
    End Get
    Set(value As DateTimeOffset?)

    End Set
  End Property


  ''' <summary>
  ''' Reads and writes go through `AR`, which is persisted as the `AR_STR` string.
  ''' </summary>
  Private Property AccessRight As AccessRight Implements Common.Interfaces.IEntityWithAccessRights.AccessRight
    Get
      Return AR
    End Get
    Set(value As AccessRight)
      AR = value
    End Set
  End Property

  Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements Common.Interfaces.IEntityWithAccessRights.AccessRights
    Get
      ' Builds a new list on each call, so adding to or removing from the result does not change
      ' `RndvEnIcAc`.
      Return RndvEnIcAc.Cast(Of IAccessRightEntity)().ToList()
    End Get
  End Property

  <Attributes.IgnoreTrack>
  Public Property IC_SHORT_DESC As String
    Get
      ' With a delegate, the getter returns the last value passed through the setter on this
      ' instance, not the `_MAIN` column.
      If AddLanguageInstanceDelegate IsNot Nothing Then
        Return IC_SHORT_DESC_COMPUTED
      Else
        Return IC_SHORT_DESC_MAIN
      End If
    End Get
    Set
      ' Blank or whitespace-only input is stored as `Nothing`; for example, "   " becomes
      ' `Nothing` and is never kept as spaces.
      If String.IsNullOrWhiteSpace(Value) Then Value = Nothing
      If AddLanguageInstanceDelegate IsNot Nothing Then
        ' `Single` throws unless the cache holds exactly one "IC_SHORT_DESC" entry for "RndvEnIc".
        ' The delegate receives that metadata, the value and this entity, and decides where the
        ' text is stored.
        AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEnIc").Single(Function(x) x.Name = "IC_SHORT_DESC"), Value, Me)
      Else
        IC_SHORT_DESC_MAIN = Value
      End If
      ' Updated in both branches so the delegate-mode getter returns the value just written, even
      ' though the language row is managed elsewhere.
      IC_SHORT_DESC_COMPUTED = Value
    End Set
  End Property

  <Attributes.IgnoreTrack>
  Public Property DESCRIPTION As String
    Get
      If AddLanguageInstanceDelegate IsNot Nothing Then
        Return DESCRIPTION_COMPUTED
      Else
        Return DESCRIPTION_MAIN
      End If
    End Get
    Set
      ' Same normalisation as `IC_SHORT_DESC`: whitespace-only text becomes `Nothing` before it is
      ' stored.
      If String.IsNullOrWhiteSpace(Value) Then Value = Nothing

      If AddLanguageInstanceDelegate IsNot Nothing Then
        ' Needs exactly one "DESCRIPTION" entry in the "RndvEnIc" localizable metadata, otherwise
        ' `Single` throws before anything is stored.
        AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEnIc").Single(Function(x) x.Name = "DESCRIPTION"), Value, Me)
      Else
        DESCRIPTION_MAIN = Value
      End If
      ' Keeps the delegate-mode getter in step with the last write.
      DESCRIPTION_COMPUTED = Value
    End Set
  End Property

  ''' <summary>
  ''' Part of the IHasLanguageEntity interface
  ''' Delegate used by LanguageBehavior and ChildItemManager to add language Instance to this object, must be filled by Model
  ''' </summary>
  ''' 
  <Attributes.IgnoreSerialization>
  Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

  ''' <summary>
  '''  Only used by other modules than Model
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' Returns a copy of the language rows, so changes to the returned collection do not reach
      ' `RndvEnIcLang`.
      Return RndvEnIcLang.Cast(Of ILanguageEntity)().ToList()
    End Get
  End Property

  ''' <summary>
  ''' Should only be used during import
  ''' </summary>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
    ' A `Nothing` argument is ignored. While the collection is still the `HashSet` from the
    ' constructor, adding an item already present leaves it unchanged.
    If aLangEntity IsNot Nothing Then
      Me.RndvEnIcLang.Add(aLangEntity)
    End If
  End Sub
  ''' <summary>
  ''' Forwards to the `Friend` method so both entry points share the null check.
  ''' </summary>
  Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    Me.AttachLanguageEntity(aLangEntity)
  End Sub

  ''' <summary>
  ''' `EN`, `IC` and `ICNODE` together form the entity key, ordered by the numbers 1, 2 and 5 in
  ''' their attributes.
  ''' </summary>
  <Attributes.EntityKey(1)>
  Public Property EN As Decimal

  <Attributes.EntityKey(2)>
  Public Property IC As Decimal
  Private _IC_SHORT_DESC_COMPUTED As String
  ''' <summary>
  ''' The setter is `Protected`, so outside code cannot write the computed copy directly; it changes
  ''' only through `IC_SHORT_DESC`.
  ''' </summary>
  <Obsolete()>
  Public Property IC_SHORT_DESC_COMPUTED As String
    Get
      Return _IC_SHORT_DESC_COMPUTED
    End Get
    Protected Set(value As String)
      _IC_SHORT_DESC_COMPUTED = value
    End Set
  End Property
  Private _IC_SHORT_DESC_MAIN As String
  ''' <summary>
  ''' Holds the stored short description used when no language delegate is set; it is written only
  ''' by the `IC_SHORT_DESC` setter.
  ''' </summary>
  <Obsolete()>
  Public Property IC_SHORT_DESC_MAIN As String
    Get
      Return _IC_SHORT_DESC_MAIN
    End Get
    Protected Set(value As String)
      _IC_SHORT_DESC_MAIN = value
    End Set
  End Property
  <Attributes.EntityKey(5)>
  Public Property ICNODE As Decimal
  ''' <summary>
  ''' Aliases ICNODE, the last key part, so setting NodeNumber changes the entity's key.
  ''' </summary>
  Public Property NodeNumber As Decimal Implements IHasNodeNumber.NodeNumber
    Get
      Return ICNODE
    End Get
    Set(value As Decimal)
      ICNODE = value
    End Set
  End Property
  Public Property IP_VERSION As Decimal?
  Private _DESCRIPTION_COMPUTED As String
  ''' <summary>
  ''' Mirrors `IC_SHORT_DESC_COMPUTED`: it caches the last `DESCRIPTION` written and is read only in
  ''' delegate mode.
  ''' </summary>
  <Obsolete()>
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
  ''' Holds the stored description used when no language delegate is set.
  ''' </summary>
  <Obsolete()>
  Public Property DESCRIPTION_MAIN As String
    Get
      Return _DESCRIPTION_MAIN
    End Get
    Protected Set(value As String)
      _DESCRIPTION_MAIN = value
    End Set
  End Property
  Public Property WINSIZE_X As Decimal
  Public Property WINSIZE_Y As Decimal
  Private _IS_PROTECTED_STR As String
  ''' <summary>
  ''' The string columns in this class are the persisted form. Each matching enum property converts
  ''' the string through `EdmFunctions` on every read and writes back the enum's description on
  ''' every set.
  ''' </summary>
  <Obsolete()>
  Public Property IS_PROTECTED_STR As String
    Get
      Return _IS_PROTECTED_STR
    End Get
    Protected Set(value As String)
      _IS_PROTECTED_STR = value
    End Set
  End Property
  Public Property IS_PROTECTED As ThreeState
    Get
      ' Converted afresh on each read, so a changed `IS_PROTECTED_STR` shows up at once in
      ' `IS_PROTECTED`.
      Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
    End Get
    Set(value As ThreeState)
      IS_PROTECTED_STR = value.GetDescription
    End Set
  End Property
  Private _HIDDEN_STR As String
  <Obsolete()>
  Public Property HIDDEN_STR As String
    Get
      Return _HIDDEN_STR
    End Get
    Protected Set(value As String)
      _HIDDEN_STR = value
    End Set
  End Property
  Public Property HIDDEN As ThreeState
    Get
      ' Decoded from `HIDDEN_STR` on every access, and the private infocard `HIDDEN` goes through
      ' this property.
      Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
    End Get
    Set(value As ThreeState)
      HIDDEN_STR = value.GetDescription
    End Set
  End Property
  Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
  Private _LOG_HS_STR As String
  <Obsolete()>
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
      ' Backs the infocard `LOG_HS` and is stored only as `LOG_HS_STR`.
      Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(value As NullableBool)
      LOG_HS_STR = value.GetDescription
    End Set
  End Property

  Private _ALLOW_MODIFY_STR As String
  <Obsolete()>
  Public Property ALLOW_MODIFY_STR As String
    Get
      Return _ALLOW_MODIFY_STR
    End Get
    Protected Set(value As String)
      _ALLOW_MODIFY_STR = value
    End Set
  End Property
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      ' The lifecycle interface reads and writes modification permission through this
      ' string-backed property.
      Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription
    End Set
  End Property
  Private _ACTIVE_STR As String
  <Obsolete()>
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
      ' Deactivation state round-trips through `ACTIVE_STR` in the same way.
      Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription
    End Set
  End Property

  Public Property LC As Decimal? Implements IStatusChangingEntity.LC
  Public Property LC_VERSION As Decimal? Implements IStatusChangingEntity.LC_VERSION
  Public Property SS As Decimal? Implements IStatusChangingEntity.SS
  Public Property UNIQUE_ID As Decimal
  Public Property IMG_LINK As String
  Private _AR_STR As String
  <Obsolete()>
  Public Property AR_STR As String
    Get
      Return _AR_STR
    End Get
    Protected Set(value As String)
      _AR_STR = value
    End Set
  End Property
  Public Property AR As AccessRight
    Get
      ' Access right is stored only as the description string in `AR_STR`.
      Return EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As AccessRight)
      AR_STR = value.GetDescription
    End Set
  End Property
  Private mLifeCycleEvaluationPath As List(Of Decimal?)

  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      ' Created on first read and then reused, so callers can append to the returned list and see
      ' their entries on later reads.
      If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)()
      Return mLifeCycleEvaluationPath
    End Get
  End Property
  Private Property mWHAT As String
  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once `mWHAT` holds the description of `What.Default`, later assignments are ignored, so
      ' that value stays for the life of this object.
      If mWHAT <> Common.Enums.What.Default.GetDescription Then
        mWHAT = value
      End If
    End Set

  End Property

  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
  ''' <summary>
  ''' Set to `True` by the constructor, so history is on unless a caller turns it off.
  ''' </summary>
  Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      ' The entity is its own auditable record, so callers looking for one get this same instance.
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' The navigation properties are `Overridable` so Entity Framework proxies can override them for
  ''' lazy loading.
  ''' </summary>
  <AccessRightObject>
  Public Overridable Property RndvEnIcAc As ICollection(Of RndvEnIcAc)
  <ConfigurationalObject>
  Public Overridable Property RndvIp As RndvIp
  Public Overridable Property RndvEnIcLang As ICollection(Of RndvEnIcLang)
  Public Overridable Property RndvEnIi As ICollection(Of RndvEnIi)
  Public Overridable Property RndvSs As RndvSs
  Public Overridable Property RndvEn As RndvEn
  Public Overridable Property RndvEnIcAu As ICollection(Of RndvEnIcAu)


  Public Overrides Function ToString() As String
    ' Formatting is handed entirely to `RnDConnection.GetStringFunction`, so the text depends on
    ' that function.
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

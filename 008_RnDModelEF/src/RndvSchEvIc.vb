' Maps a scheduler-event info card row to an entity that also acts as an info card, an
' access-right holder, a localized view over its parent RndvIp and an audited lifecycle object.
' Enum-like columns are stored as description strings in the *_STR properties and turned into
' typed values through EdmFunctions each time they are read. The three localizable texts send
' writes through UpdateLanguageInstanceDelegate when one is assigned, otherwise into the *_MAIN
' backing properties. Every write is also copied into *_COMPUTED. EntityKey attributes number EV,
' IC and ICNODE as key parts 2 to 4, and NodeNumber writes straight into ICNODE.
Imports System.Collections.Concurrent
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Async
Imports RnD.Common.Comparison
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' The attributes tie this entity to object-type code 52 and name RndvSchEvHs and
''' RndvSchEvIcHsDetails as its history table and history-details types.
''' </summary>
<ObjectType(Global.RnD.Common.Enums.ObjectType.SchedulerEventInfoCard, 52)>
<HistoryTable(GetType(RndvSchEvHs))>
<HistoryDetails(GetType(RndvSchEvIcHsDetails))>
Public Class RndvSchEvIc
  Inherits BaseEntity
  Implements IEventRules
  Implements IInfoCardEntity
  Implements IEntityWithAccessRights
  Implements IHasLanguageEntity
  Implements IHasParentLanguageEntity
  Implements IEntityWithLifecycle
  Implements IAuditable
  Implements IHasAuditableEntity
  Implements IDeactivatableEntity
  Implements IStatusChangingEntity
  Implements IHasNodeNumber

  ''' <summary>
  ''' Backing list for LifeCycleEvaluationPath; it stays Nothing until that property is first read.
  ''' </summary>
  Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

  ''' <summary>
  ''' Raw backing strings for the localized texts and the string-encoded enum columns; the typed
  ''' properties below read and write only through them.
  ''' </summary>
  Private _IC_SHORT_DESC_COMPUTED As String
  Private _IC_SHORT_DESC_MAIN As String
  Private _DESCRIPTION_COMPUTED As String
  Private _DESCRIPTION_MAIN As String
  Private _IS_PROTECTED_STR As String
  Private _DSP_TITLE_COMPUTED As String
  Private _DSP_TITLE_MAIN As String
  Private _FREQ_TP_STR As String
  Private _ACTIVE_STR As String
  Private _ALLOW_MODIFY_STR As String
  Private _LOG_HS_STR As String
  Private _AR_STR As String


#Region "Implementation of IInfoCardEntity"
  Private Property IInfoCardEntity_DESCRIPTION As String Implements IInfoCardEntity.DESCRIPTION
    Get
      Return DESCRIPTION
    End Get
    Set(value As String)
      DESCRIPTION = value
    End Set
  End Property
  Private Property IInfoCardEntity_DSP_TITLE As String Implements IInfoCardEntity.DSP_TITLE
    Get
      Return DSP_TITLE
    End Get
    Set(value As String)
      DSP_TITLE = value
    End Set
  End Property
  Private Property IInfoCardEntity_IC_SHORT_DESC As String Implements IInfoCardEntity.IC_SHORT_DESC
    Get
      Return IC_SHORT_DESC
    End Get
    Set(value As String)
      IC_SHORT_DESC = value
    End Set
  End Property
  ''' <summary>
  ''' Forwards to LOG_HS, so the interface and the class share one stored LOG_HS_STR value.
  ''' </summary>
  Private Property IInfoCardEntity_LOG_HS As NullableBool Implements IInfoCardEntity.LOG_HS
    Get
      Return LOG_HS
    End Get
    Set(value As NullableBool)
      LOG_HS = value
    End Set
  End Property
  ''' <summary>
  ''' The interface sees a fixed value here, and the setter discards whatever is assigned, so a
  ''' caller cannot change it through IInfoCardEntity.
  ''' </summary>
  Private Property IInfoCardEntity_MANUALLY_ADDED As NullableBool Implements IInfoCardEntity.MANUALLY_ADDED
    Get
      Return NullableBool.True
    End Get
    Set(value As NullableBool)

    End Set
  End Property
  ''' <summary>
  ''' Always reports No; assignments through the interface are ignored.
  ''' </summary>
  Private Property IInfoCardEntity_HIDDEN As ThreeState Implements IInfoCardEntity.HIDDEN
    Get
      Return ThreeState.No
    End Get
    Set(value As ThreeState)

    End Set
  End Property
  Private Property IInfoCardEntity_IS_PROTECTED As ThreeState Implements IInfoCardEntity.IS_PROTECTED
    Get
      Return IS_PROTECTED
    End Get
    Set(value As ThreeState)
      IS_PROTECTED = value
    End Set
  End Property
  ''' <summary>
  ''' WINSIZE_Y is Decimal? but the interface wants Decimal, so the narrowing here needs WINSIZE_Y
  ''' to hold a value when it is read this way.
  ''' </summary>
  Private Property IInfoCardEntity_WINSIZE_Y As Decimal Implements IInfoCardEntity.WINSIZE_Y
    Get
      Return WINSIZE_Y
    End Get
    Set(value As Decimal)
      WINSIZE_Y = value
    End Set
  End Property
  Private Property IInfoCardEntity_WINSIZE_X As Decimal Implements IInfoCardEntity.WINSIZE_X
    Get
      Return WINSIZE_X
    End Get
    Set(value As Decimal)
      WINSIZE_X = value
    End Set
  End Property
  ''' <summary>
  ''' The class code is fixed to "EV" for every instance, and the setter ignores input.
  ''' </summary>
  Private Property IInfoCardEntity_IC_CLASS As String Implements IInfoCardEntity.IC_CLASS
    Get
      Return "EV"
    End Get
    Set(value As String)

    End Set
  End Property
  ''' <summary>
  ''' Execution dates always read as Nothing through the interface, and assigned dates are dropped.
  ''' </summary>
  Private Property IInfoCardEntity_EXEC_START_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_START_DATE
    Get
      Return Nothing
    End Get
    Set(value As DateTimeOffset?)

    End Set
  End Property
  Private Property IInfoCardEntity_EXEC_END_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_END_DATE
    Get
      Return Nothing
    End Get
    Set(value As DateTimeOffset?)

    End Set
  End Property
#End Region

#Region "Implementation of IEntityWithAccessRights"
  ''' <summary>
  ''' ToList builds a new list on each call, so adding to or removing from the result does not
  ''' change RndvSchEvIcAc.
  ''' </summary>
  Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
    Get
      Return RndvSchEvIcAc.Cast(Of IAccessRightEntity)().ToList()
    End Get
  End Property

  ''' <summary>
  ''' Shares storage with AR, which converts to and from AR_STR.
  ''' </summary>
  Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
    Get
      Return AR
    End Get
    Set(value As AccessRight)
      AR = value
    End Set
  End Property
#End Region

#Region "Implementation of IHasParentLanguageEntity"
  ''' <summary>
  ''' The parent IP view supplies fallback localized texts for this card.
  ''' </summary>
  Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
    Get
      Return RndvIp
    End Get
  End Property

  ''' <summary>
  ''' Pairs each localizable property of RndvSchEvIcLang with its counterpart on RndvIpLang, for
  ''' example IC_SHORT_DESC with SHORT_DESC. GetOrAdd stores the first dictionary under the runtime
  ''' type name, and later calls get that stored instance back. A new dictionary is still built as
  ''' the argument on each call.
  ''' </summary>
  Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
    Get
      Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
                      {
                        {
                          GetType(RndvSchEvIcLang).GetProperty("IC_SHORT_DESC"),
                          GetType(RndvIpLang).GetProperty("SHORT_DESC")
                        },
                        {
                          GetType(RndvSchEvIcLang).GetProperty("DESCRIPTION"),
                          GetType(RndvIpLang).GetProperty("DESCRIPTION")
                        },
                        {
                          GetType(RndvSchEvIcLang).GetProperty("DSP_TITLE"),
                          GetType(RndvIpLang).GetProperty("DSP_TITLE")
                        }
                      })

    End Get
  End Property

  <IgnoreTrack>
  Public Property IC_SHORT_DESC As String
    Get
      ' While a language delegate is attached, readers see the last value written through this
      ' setter instead of the main-language column.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return IC_SHORT_DESC_COMPUTED
      End If
      Return IC_SHORT_DESC_MAIN
    End Get
    Set(value As String)
      ' Blank or whitespace-only input is stored as Nothing, so "  " and "" both clear the text.
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If

      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Single throws unless exactly one localizable property named IC_SHORT_DESC is registered
        ' for "RndvSchEvIc". The delegate receives that PropertyInfo, the value and this entity,
        ' so it can update the right language row.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSchEvIc").Single(Function(x) x.Name = "IC_SHORT_DESC"), value, Me)
      Else
        IC_SHORT_DESC_MAIN = value
      End If

      ' Runs on both branches, so the computed copy always matches the value most recently
      ' assigned.
      IC_SHORT_DESC_COMPUTED = value
    End Set
  End Property
  <IgnoreTrack>
  Public Property DESCRIPTION As String
    Get
      ' Same routing as IC_SHORT_DESC: the computed copy is returned while the delegate is set,
      ' and the main column otherwise.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return DESCRIPTION_COMPUTED
      End If
      Return DESCRIPTION_MAIN
    End Get
    Set(value As String)
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If

      ' The delegate, not DESCRIPTION_MAIN, takes the write while language handling is active, so
      ' the main column keeps its earlier value.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSchEvIc").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
      Else
        DESCRIPTION_MAIN = value
      End If

      DESCRIPTION_COMPUTED = value
    End Set
  End Property
  <IgnoreTrack>
  Public Property DSP_TITLE As String
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return DSP_TITLE_COMPUTED
      End If
      Return DSP_TITLE_MAIN
    End Get
    Set(value As String)
      ' Normalizes empty and whitespace titles to Nothing before routing them to the delegate or
      ' the main column.
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If

      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvSchEvIc").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
      Else
        DSP_TITLE_MAIN = value
      End If

      DSP_TITLE_COMPUTED = value
    End Set
  End Property

  ''' <summary>
  ''' Excluded from serialization. Whether it is Nothing decides if the localizable setters write to
  ''' language rows or to the *_MAIN columns.
  ''' </summary>
  <IgnoreSerialization>
  Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
  ''' <summary>
  ''' Returns a fresh list each time, so items added to it never reach RndvSchEvIcLang;
  ''' AttachLanguageEntity is the way to add one.
  ''' </summary>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      Return RndvSchEvIcLang.Cast(Of ILanguageEntity)().ToList()
    End Get
  End Property

  ''' <summary>
  ''' A Nothing argument is ignored. Any other argument must be a RndvSchEvIcLang, or CType throws
  ''' InvalidCastException.
  ''' </summary>
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    If aLangEntity IsNot Nothing Then
      RndvSchEvIcLang.Add(CType(aLangEntity, RndvSchEvIcLang))
    End If
  End Sub
#End Region

#Region "Implementation of IEventRules"
  ''' <summary>
  ''' Shadows hides same-named base members for ICNODE and the later Shadows properties, so code
  ''' that holds a BaseEntity reference reaches the base versions instead.
  ''' </summary>
  Public Property SCH As Decimal
  <EntityKey(2)>
  Public Property EV As Decimal
  <EntityKey(3)>
  Public Property IC As Decimal
  <EntityKey(4)>
  Public Shadows Property ICNODE As Decimal
#End Region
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

  ''' <summary> Версия ИР </summary>
  Public Shadows Property IP_VERSION As Decimal

  ''' <summary>
  ''' Protected setters on these *_COMPUTED and *_MAIN members limit writes to this class and
  ''' subclasses; outside code changes them only through the localizable properties.
  ''' </summary>
  <Obsolete>
  Public Property IC_SHORT_DESC_COMPUTED As String
    Get
      Return _IC_SHORT_DESC_COMPUTED
    End Get
    Protected Set(value As String)
      _IC_SHORT_DESC_COMPUTED = value
    End Set
  End Property

  <Obsolete>
  Public Property IC_SHORT_DESC_MAIN As String
    Get
      Return _IC_SHORT_DESC_MAIN
    End Get
    Protected Set(value As String)
      _IC_SHORT_DESC_MAIN = value
    End Set
  End Property

  <Obsolete>
  Public Property DESCRIPTION_COMPUTED As String
    Get
      Return _DESCRIPTION_COMPUTED
    End Get
    Protected Set(value As String)
      _DESCRIPTION_COMPUTED = value
    End Set
  End Property

  <Obsolete>
  Public Property DESCRIPTION_MAIN As String
    Get
      Return _DESCRIPTION_MAIN
    End Get
    Protected Set(value As String)
      _DESCRIPTION_MAIN = value
    End Set
  End Property
  ''' <summary>
  ''' Ширина в точках в графическом представлении
  ''' </summary>
  Public Property WINSIZE_X As Decimal?

  ''' <summary>
  ''' Высота в точках в графическом представлении
  ''' </summary>
  Public Property WINSIZE_Y As Decimal?

  ''' <summary>
  ''' Признак защиты
  ''' </summary>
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
  ''' Each read converts IS_PROTECTED_STR, and each write stores the enum's description, so the
  ''' string column is the only persisted state.
  ''' </summary>
  Public Property IS_PROTECTED As ThreeState
    Get
      Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
    End Get
    Set(value As ThreeState)
      IS_PROTECTED_STR = value.GetDescription
    End Set
  End Property

  ''' <summary>
  '''  Ссылка на изображения в хранилище
  ''' </summary>
  Public Property IMG_LINK As String

  <Obsolete>
  Public Property DSP_TITLE_COMPUTED As String
    Get
      Return _DSP_TITLE_COMPUTED
    End Get
    Protected Set(value As String)
      _DSP_TITLE_COMPUTED = value
    End Set
  End Property

  <Obsolete>
  Public Property DSP_TITLE_MAIN As String
    Get
      Return _DSP_TITLE_MAIN
    End Get
    Protected Set(value As String)
      _DSP_TITLE_MAIN = value
    End Set
  End Property


  <Obsolete>
  Public Property FREQ_TP_STR As String
    Get
      Return _FREQ_TP_STR
    End Get
    Protected Set(value As String)
      _FREQ_TP_STR = value
    End Set
  End Property

  ''' <summary>
  ''' FREQ_TP keeps no field of its own; it is recomputed from FREQ_TP_STR on every read.
  ''' </summary>
  Public Property FREQ_TP As FrequencyType
    Get
      Return Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
    End Get
    Set(value As FrequencyType)
      FREQ_TP_STR = value.GetDescription
    End Set
  End Property

#Region "Переопределения для ViewLifecycle"
  ''' <summary>
  ''' Жизненный цикл
  ''' </summary>
  Public Shadows Property LC As Decimal? Implements IEntityWithLifecycle.LC

  ''' <summary>
  ''' Версия жизненного цикла
  ''' </summary>
  Public Shadows Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

  ''' <summary>
  ''' Статус в жизненном цикле
  ''' </summary>
  Public Shadows Property SS As Decimal? Implements IEntityWithLifecycle.SS

  <Obsolete>
  Public Property ACTIVE_STR() As String
    Get
      Return _ACTIVE_STR
    End Get
    Protected Set(value As String)
      _ACTIVE_STR = value
    End Set
  End Property

  ''' <summary>
  ''' Implements IDeactivatableEntity.ACTIVE, backed only by the ACTIVE_STR description string.
  ''' </summary>
  Public Shadows Property ACTIVE() As NullableBool Implements IDeactivatableEntity.ACTIVE
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription
    End Set
  End Property

  <Obsolete>
  Public Property ALLOW_MODIFY_STR() As String
    Get
      Return _ALLOW_MODIFY_STR
    End Get
    Protected Set(value As String)
      _ALLOW_MODIFY_STR = value
    End Set
  End Property

  ''' <summary>
  ''' The lifecycle modify flag is derived from ALLOW_MODIFY_STR on each read.
  ''' </summary>
  Public Shadows Property ALLOW_MODIFY() As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription
    End Set
  End Property

#End Region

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
  ''' Backs both this property and IInfoCardEntity.LOG_HS through LOG_HS_STR.
  ''' </summary>
  Public Property LOG_HS As NullableBool
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(value As NullableBool)
      LOG_HS_STR = value.GetDescription
    End Set
  End Property

#Region "Implementation of IEntityWithAccessRights"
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
  ''' Typed view of AR_STR, also used by IEntityWithAccessRights.AccessRight.
  ''' </summary>
  Public Property AR As AccessRight
    Get
      Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As AccessRight)
      AR_STR = value.GetDescription
    End Set
  End Property
#End Region

#Region "Реализация интерфейса IEntityWithLifecycle"
  ''' <summary>
  ''' Lazily creates the list once and then returns the same instance, so entries a caller adds stay
  ''' on the entity for later reads.
  ''' </summary>
  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      If mLifeCycleEvaluationPath Is Nothing Then
        mLifeCycleEvaluationPath = New List(Of Decimal?)
      End If
      Return mLifeCycleEvaluationPath
    End Get
  End Property


  '''<summary> Акроним дерева-объекта (стандартного свойства) </summary>
  Private Property mWHAT As String

  ''' <summary>
  ''' Once mWHAT holds the IC_EVENT_MEMBER description, later assignments are silently ignored and
  ''' that value stays fixed. Until then every assignment is accepted.
  ''' </summary>
  Public Overloads Property WHAT As String Implements IAuditable.WHAT
    Get
      Return Me.mWHAT
    End Get
    Set(value As String)
      If Me.mWHAT <> Global.RnD.Common.Enums.What.IC_EVENT_MEMBER.GetDescription() Then
        Me.mWHAT = value
      End If
    End Set
  End Property

  ''' <summary> Признак наличия свойства </summary>
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
  ''' <summary> На один больше чем последний SEQ в LC_T для WHAT=IC </summary>
  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
#End Region

#Region "Реализация интерфейса IEventRules"
  ''' <summary> На один больше чем последний SEQ в IC </summary>
  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region

#Region "Implementation of IAuditable"
  ''' <summary>
  ''' History is on by default for every new instance; callers set it False to leave changes
  ''' unrecorded.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

  ''' <summary>
  ''' Returns the entity itself, so this entity serves as its own audit target.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property
#End Region

#Region "Связи между объектами (Relations)"
  ''' <summary>
  ''' Starts as an empty HashSet, so access-right rows can be added to a newly created entity
  ''' without a null check.
  ''' </summary>
  <AccessRightObject()>
  Public Overridable Property RndvSchEvIcAc As ICollection(Of RndvSchEvIcAc) = New HashSet(Of RndvSchEvIcAc)

  ''' <summary>
  ''' Parent IP; ParentView returns it as the fallback language source.
  ''' </summary>
  <ConfigurationalObject()>
  Public Overridable Property RndvIp As RndvIp

  ''' <summary>
  ''' Элемент настройки Подсистемы проектирования
  ''' </summary>
  Public Overridable Property RndvSchEvIcLang As ICollection(Of RndvSchEvIcLang) = New HashSet(Of RndvSchEvIcLang)

  ''' <summary>
  ''' Navigation properties are Overridable so the data layer can override them.
  ''' </summary>
  Public Overridable Property RndvSchEv As RndvSchEv
  ''' <summary>
  ''' Initialized empty, like the other collections, so Add works before the entity is loaded or
  ''' saved.
  ''' </summary>
  Public Overridable Property RndvSchEvIis As ICollection(Of RndvSchEvIi) = New HashSet(Of RndvSchEvIi)

  Public Overridable Property RndvSs As RndvSs
#End Region

  ''' <summary>
  ''' The display text comes from RnDConnection.GetStringFunction, not from the fields of this
  ''' class.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

' Defines the worksheet-type entity with its scalar columns, descriptions, lifecycle and audit
' fields, and its child collections. Flag-like values live as text in the obsolete *_STR
' properties, and typed properties convert them through Enums.EdmFunctions on read and
' GetDescription on write. Short description and description go to the attached language delegate
' when one is set, otherwise to the *_MAIN columns. Many interface members are mapped onto the
' class's own properties, such as ID onto WT and the access right onto AR.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common
Imports RnD.Common.History
Imports RnD.Model.EF.Enums
Imports RnD.Common.MetaData
Imports RnD.Common.Enums


<Attributes.ObjectType(ObjectType.WorksheetType, 83)>
<Attributes.HistoryTable(GetType(RnD.Model.EF.RndvWtHs))> 
<Attributes.HistoryDetails(GetType(RnD.Model.EF.RndvWtHsDetails))> 
Partial Public Class RndvWt 
  Inherits BaseEntity
  Implements IEntityWithUniqueId
  Implements IEntityWithAccessRights, IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable, IHasAuditableEntity,
    IEntityWithAttributes, IConfigurationalEntityWithVersioning, IDeactivatableEntity, ITransferableEntityWithVersioning, IHasSequence,
    IEntityWithEffectiveDates, IConfEntityWithNumericId, IStatusChangingEntity, IStatusChangingConfigurationEntity, IAssignableToWorkspace,
    IEntityWithLastComment

  ''' <summary>
  ''' Every navigation collection starts as an empty HashSet so that code such as
  ''' AttachLanguageEntity can call Add on a new instance without meeting Nothing.
  ''' </summary>
  Public Sub New()
    Me.RndvWtAc = New HashSet(Of RndvWtAc)
    Me.RndvWs = New HashSet(Of RndvWs)
    Me.RndvWtRows = New HashSet(Of RndvWtRows)
    Me.RndvWtIp = New HashSet(Of RndvWtIp)
    Me.RndvWtAu = New HashSet(Of RndvWtAu)
    Me.RndvWtLang = New HashSet(Of RndvWtLang)
  End Sub

  ' IEntityWithAccessRights Implementation
  Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
    Get
      ' Goes through AR, so the value is read from and written to AR_STR text.
      Return AR
    End Get
    Set(value As AccessRight)
      AR = value
    End Set
  End Property

  Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
    Get
      ' ToList builds a new list on each call, so adding to or removing from the result leaves
      ' RndvWtAc unchanged.
      Return RndvWtAc.Cast(Of IAccessRightEntity).ToList
    End Get
  End Property

  Public Property SHORT_DESC As [String] Implements IHasDescriptions.SHORT_DESC
    Get
      ' With a language delegate attached, the value last set (SHORT_DESC_COMPUTED) is returned
      ' rather than the stored main column.
      If _AddLanguageInstanceDelegate IsNot Nothing Then
        Return SHORT_DESC_COMPUTED
      Else
        Return SHORT_DESC_MAIN
      End If
    End Get
    Set(value As [String])
      ' Blank input is stored as Nothing, so "   " and "" both end up as Nothing.
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If _AddLanguageInstanceDelegate IsNot Nothing Then
        ' Single throws if the metadata cache holds no entry, or more than one, named SHORT_DESC
        ' for RndvWt. In this branch SHORT_DESC_MAIN is not written.
        _AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWt").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
      Else
        SHORT_DESC_MAIN = value
      End If
      ' Set in both branches so the getter in delegate mode returns exactly what was just
      ' assigned.
      SHORT_DESC_COMPUTED = value
    End Set
  End Property

  Public Property DESCRIPTION As [String] Implements IHasDescriptions.DESCRIPTION
    Get
      ' Same choice as SHORT_DESC: the delegate's presence decides whether the computed or the
      ' main value is returned.
      If _AddLanguageInstanceDelegate IsNot Nothing Then
        Return DESCRIPTION_COMPUTED
      Else
        Return DESCRIPTION_MAIN
      End If
    End Get
    Set(value As [String])
      If String.IsNullOrWhiteSpace(value) Then
        value = Nothing
      End If
      If _AddLanguageInstanceDelegate IsNot Nothing Then
        ' Same path as SHORT_DESC, looking up the DESCRIPTION metadata entry, and DESCRIPTION_MAIN
        ' is left untouched here.
        _AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWt").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
      Else
        DESCRIPTION_MAIN = value
      End If
      DESCRIPTION_COMPUTED = value
    End Set
  End Property
 
  ' IHasLanguageEntity Implementation 
  <IgnoreSerialization>
  Private Property _AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate


  ' A shortcut to underlying language table 
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' Returns a fresh copy, so language rows must be added through AttachLanguageEntity rather
      ' than through this list.
      Return RndvWtLang.Cast(Of ILanguageEntity).ToList
    End Get
  End Property

  ' attach a language entity to an object 
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) 
    ' A Nothing argument is silently ignored; any other object that is not an RndvWtLang makes
    ' DirectCast throw InvalidCastException.
    If aLangEntity IsNot Nothing Then
      RndvWtLang.Add(DirectCast(aLangEntity, RndvWtLang))
    End If
  End Sub
 
  Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    AttachLanguageEntity(aLangEntity)
  End Sub


  Public Property WT As [Decimal]
  ''' <summary>
  ''' ID and WT share one value: setting ID to 5 makes WT 5, and the reverse.
  ''' </summary>
  <EntityKey(1)>
  Public Property ID As [Decimal] Implements IConfEntityWithNumericId.ID
    Get
      Return WT
    End Get
    Set
      WT = Value
    End Set
  End Property

  <Obsolete>
  Public Property SHORT_DESC_COMPUTED As [String]
  <Obsolete>
  Public Property SHORT_DESC_MAIN As [String]
  Public Property VERSION As [Decimal] Implements IConfigurationalEntityWithVersioning.VERSION
  Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
  Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL
  <Obsolete>
  Public Property DESCRIPTION_COMPUTED As [String]
  <Obsolete>
  Public Property DESCRIPTION_MAIN As [String]
  Public Property MIN_ROWS As [Decimal]
  Public Property MAX_ROWS As [Decimal]
  Public Property VALID_CF As [String]
  Public Property DESCR_DOC As [String]
  Public Property DESCR_DOC_VERSION As Nullable(Of [Decimal])
  Public Property WS_LY As Nullable(Of [Decimal])
  Public Property WS_UC As [String]
  Public Property WS_LC As Nullable(Of [Decimal])
  Public Property WS_LC_VERSION As Nullable(Of [Decimal])
  <Obsolete>
  Public Property INHERIT_AU_STR As [String]
  <IgnoreSerialization()>
  Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
    Get
      ' The typed value is derived from INHERIT_AU_STR on each read; the setter stores the enum's
      ' description text, so a round trip relies on ConvertThreeState accepting that text.
      Return Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
    End Get
    Set(value As ThreeState)
      INHERIT_AU_STR = value.GetDescription()
    End Set
  End Property

  Public Property LAST_COMMENT As [String] Implements IEntityWithLastComment.LAST_COMMENT
  Public Property WT_CLASS As [String]
  <Obsolete>
  Public Property LOG_HS_STR As [String]
  Public Property LOG_HS As NullableBool
    Get
      ' Same text-backed pattern as INHERIT_AU, converting through ConvertNullableBool.
      Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(value As NullableBool)
      LOG_HS_STR = value.GetDescription()
    End Set
  End Property

  <Obsolete>
  Public Property ALLOW_MODIFY_STR As [String]
  <IgnoreSerialization()>
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      ' ALLOW_MODIFY is kept as text in ALLOW_MODIFY_STR and converted on every read.
      Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription()
    End Set
  End Property

  <Obsolete>
  Public Property ACTIVE_STR As [String]
  <IgnoreSerialization()>
  Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
    Get
      ' ACTIVE follows the same text-backed pattern with ConvertNullableBool.
      Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription()
    End Set
  End Property

  Public Property LC As Nullable(Of [Decimal]) Implements IEntityWithLifecycle.LC
  Public Property LC_VERSION As Nullable(Of [Decimal]) Implements IEntityWithLifecycle.LC_VERSION
  Public Property SS As Nullable(Of [Decimal]) Implements IEntityWithLifecycle.SS
  <Obsolete>
  Public Property ALLOW_ANY_IP_STR As [String]
  Public Property ALLOW_ANY_IP As NullableBool
    Get
      ' ALLOW_ANY_IP reads and writes ALLOW_ANY_IP_STR through the same conversions.
      Return Enums.EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
    End Get
    Set(value As NullableBool)
      ALLOW_ANY_IP_STR = value.GetDescription()
    End Set
  End Property

  <Obsolete>
  Public Property WT_TP_STR As [String]
  ''' <summary>
  ''' Marked Filterable; the stored form is still the text in WT_TP_STR.
  ''' </summary>
  <Filterable()>
  Public Property WT_TP As NullableBool
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(WT_TP_STR)
    End Get
    Set(value As NullableBool)
      WT_TP_STR = value.GetDescription()
    End Set
  End Property

  <Obsolete>
  Public Property AR_STR As [String]
  Public Property AR As AccessRight
    Get
      ' AR is the only source for the IEntityWithAccessRights.AccessRight member above, and both
      ' resolve to AR_STR.
      Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
    End Get
    Set(value As AccessRight)
      AR_STR = value.GetDescription()
    End Set
  End Property

  <IgnoreSerialization()>
  Public Property UNIQUE_ID As [Decimal] Implements IEntityWithUniqueId.UNIQUE_ID
  <Obsolete>
  Public Property TRANSFERRED_STR As [String]
  <IgnoreSerialization()>
  Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
    Get
      ' TRANSFERRED is text-backed in TRANSFERRED_STR, like the other flag properties.
      Return Enums.EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
    End Get
    Set(value As NullableBool)
      TRANSFERRED_STR = value.GetDescription()
    End Set
  End Property


  Private mLifeCycleEvaluationPath As List(Of [Nullable](Of [Decimal])) = Nothing

  <IgnoreSerialization()>
  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of [Nullable](Of [Decimal])) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      ' The list is created lazily once and the same instance is returned afterwards, so entries
      ' added by callers persist on this object.
      If mLifeCycleEvaluationPath Is Nothing Then
        mLifeCycleEvaluationPath = New List(Of [Nullable](Of [Decimal]))
      End If
      Return mLifeCycleEvaluationPath
    End Get
  End Property

  ' ======================================================================================
  '  Interface properties, for internal use only
  ' ======================================================================================
  ' The "What am I" field

  Private Property mWHAT As [String] ' Interface property is implemented explicitly

  Public Property WHAT() As [String] Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set
      ' Once mWHAT holds the Working_Type description, later assignments are ignored. For example,
      ' after that value is set, assigning any other string leaves WHAT unchanged.
      If mWHAT <> RnD.Common.Enums.What.Working_Type.GetDescription Then
        mWHAT = Value
      End If
    End Set
  End Property

  <IgnoreSerialization()>
  Public Property WHAT_DESCRIPTION As [String] Implements IAuditable.WHAT_DESCRIPTION

  <IgnoreSerialization()>
  Public Property TR_SEQ As [Decimal] Implements IAuditable.TR_SEQ

  <IgnoreSerialization()>
  Public Property EV_SEQ As [Decimal] Implements IAuditable.EV_SEQ

  ' ======================================================================================
  ' End of interface properties block
  ' ======================================================================================



  <DefaultValue(True)>
  Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

  ' Make object available as IAuditable
  <IgnoreSerialization>
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      ' Returns the entity itself, since it implements IAuditable directly.
      Return Me
    End Get
  End Property

    ''' <summary>
    ''' Navigation properties are Overridable so Entity Framework can override them in proxy types.
    ''' </summary>
    Public Overridable Property RndvSs() As RndvSs

    Public Overridable Property RndvLc() As RndvLc

    ''' <summary>
    ''' This collection is marked as the access-right source and is the one
    ''' IEntityWithAccessRights.AccessRights exposes.
    ''' </summary>
    <Attributes.AccessRightObject()>
    Public Overridable Property RndvWtAc() As ICollection(Of RndvWtAc)

    Public Overridable Property RndvWs() As ICollection(Of RndvWs)

    Public Overridable Property RndvWtRows() As ICollection(Of RndvWtRows)

    Public Overridable Property RndvWtIp() As ICollection(Of RndvWtIp)

    Public Overridable Property RndvWtAu() As ICollection(Of RndvWtAu)

    Public Overridable Property RndvWtLang() As ICollection(Of RndvWtLang)

  Public Overrides Function ToString() As String
    ' The text form is produced by RnDConnection.GetStringFunction rather than built from this
    ' class's fields.
    Return RnDConnection.GetStringFunction(Me)
  End Function
End Class

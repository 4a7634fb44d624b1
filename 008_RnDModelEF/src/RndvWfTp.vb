' Holds one versioned configuration record tagged as a workflow template, with its child
' collections, lifecycle fields, audit fields and localized descriptions. Most flag-like values
' are stored as strings behind obsolete properties, and typed wrappers convert them on every read
' and write. SHORT_DESC and DESCRIPTION choose between a main and a computed backing value
' depending on whether UpdateLanguageInstanceDelegate is set, so that delegate should be assigned
' before descriptions are written. The composite key ID and VERSION are aliases over WF_TP and
' WF_TP_VERSION, and WHAT becomes fixed once it holds the NONE marker.
Imports System.Runtime.Serialization
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<ObjectType(RnD.Common.Enums.ObjectType.WorkflowTemplate, 77)>
<HistoryTable(GetType(RndvWfTpHs))>
<HistoryDetails(GetType(RndvWfTpHsDetails))>
Partial Public Class RndvWfTp
  Inherits BaseEntity
  Implements IEntityWithAccessRights, IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle,
             IAuditable, IHasAuditableEntity, IEntityWithAttributes,
             IConfigurationalEntityWithVersioning, IDeactivatableEntity, IHasSequence,
             IEntityWithEffectiveDates, IConfEntityWithNumericId, IStatusChangingEntity, IStatusChangingConfigurationEntity, IEntityWithLastComment

  ''' <summary>
  ''' Every child collection starts as an empty set so a new instance can take children at once;
  ''' AccessRights, LanguageView and AttachLanguageEntity all read these collections and would fail
  ''' on Nothing.
  ''' </summary>
  Public Sub New()
    Me.RndvWf = New HashSet(Of RndvWf)
    Me.RndvWfTpIp = New HashSet(Of RndvWfTpIp)
    Me.RndvWfTpAu = New HashSet(Of RndvWfTpAu)
    Me.RndvWfTpAc = New HashSet(Of RndvWfTpAc)
    Me.RndvWfTpLang = New HashSet(Of RndvWfTpLang)
  End Sub

  ' lifecycle
  Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      ' The list is created on first access and the same instance is returned afterwards, so
      ' entries added by one caller stay visible to later callers, and the property never yields
      ' Nothing.
      If mLifeCycleEvaluationPath Is Nothing Then
        mLifeCycleEvaluationPath = New List(Of Decimal?)
      End If
      Return mLifeCycleEvaluationPath
    End Get
  End Property

  ' calculated
  Private Property mWHAT As String

  ''' <summary>
  ''' History is on for every new instance unless a caller turns it off.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
  Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      ' The entity is its own audit target, so audit code handles it through IAuditable directly.
      Return Me
    End Get
  End Property

#Region "Extensions"

  ''' <summary>
  ''' Written by every SHORT_DESC set and read back only while UpdateLanguageInstanceDelegate is
  ''' set.
  ''' </summary>
  Private _SHORT_DESC_COMPUTED As String
  ''' <summary>
  ''' DO NOT USE it directly. (Use SHORT_DESC instead.)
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
  ''' DO NOT USE it directly. (Use SHORT_DESC instead.)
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
  ''' <summary>
  ''' DO NOT USE it directly. (Use DESCRIPTION instead.)
  ''' </summary>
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
  ''' DO NOT USE it directly. (Use DESCRIPTION instead.)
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

  ''' <summary>   System(DB) &gt; EffectiveUserID(impersonated) &gt; SessionUserID	</summary>
  <Filterable>
  Public Property CREATED_BY As Decimal?

  ''' <summary> System(DB) </summary>
  <Filterable>
  Public Property CREATION_DATE As DateTimeOffset?

  Private _ALLOW_MODIFY_STR As String
  ''' <summary>
  ''' DO NOT USE it directly. (Use ALLOW_MODIFY instead.)
  ''' </summary>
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
  ''' The string column is the stored form; the getter converts it with ConvertAllowModify each
  ''' time, and the setter stores the enum's description, so a round trip works only while those two
  ''' mappings agree.
  ''' </summary>
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      Return ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set
      ALLOW_MODIFY_STR = Value.GetDescription
    End Set
  End Property

  Private _ACTIVE_STR As String
  ''' <summary>
  ''' DO NOT USE it directly. (Use ACTIVE instead.)
  ''' </summary>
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
  ''' Same string-backed pattern as ALLOW_MODIFY, using ConvertNullableBool on the stored text.
  ''' </summary>
  Public Property [ACTIVE] As NullableBool Implements IDeactivatableEntity.ACTIVE
    Get
      Return ConvertNullableBool(ACTIVE_STR)
    End Get
    Set
      ACTIVE_STR = Value.GetDescription
    End Set
  End Property

  Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
  Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
  Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

  Private _INHERIT_AU_STR As String
  ''' <summary>
  ''' DO NOT USE it directly. (Use INHERIT_AU instead.)
  ''' </summary>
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
  ''' Same pattern, mapped through ConvertThreeState.
  ''' </summary>
  Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
    Get
      Return ConvertThreeState(INHERIT_AU_STR)
    End Get
    Set
      INHERIT_AU_STR = Value.GetDescription
    End Set
  End Property

  Private _AR_STR As String
  ''' <summary>
  ''' DO NOT USE it directly. (Use AR instead.)
  ''' </summary>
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
  ''' Same pattern, mapped through ConvertAccessRight.
  ''' </summary>
  Public Property AR As AccessRight Implements IEntityWithAccessRights.AccessRight
    Get
      Return ConvertAccessRight(AR_STR)
    End Get
    Set
      AR_STR = Value.GetDescription
    End Set
  End Property
  Public ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
    Get
      ' Returns a new list on each call, so adding to the result does not change RndvWfTpAc.
      Return RndvWfTpAc.Cast(Of IAccessRightEntity).ToList
    End Get
  End Property

  Private _LOG_HS_STR As String
  ''' <summary>
  ''' DO NOT USE it directly. (Use LOG_HS instead.)
  ''' </summary>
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
      Return ConvertNullableBool(LOG_HS_STR)
    End Get
    Set
      LOG_HS_STR = Value.GetDescription
    End Set
  End Property


  Public Property WF_LC As Decimal?
  Public Property WF_LC_VERSION As Decimal?

  Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

  Public Property UNIQUE_ID As Decimal

#End Region

#Region "Entity Keys"

  Public Property WF_TP As Decimal
  ''' <summary>
  ''' ID reads and writes the same storage as WF_TP, and it is key part 1, ahead of VERSION as part
  ''' 2.
  ''' </summary>
  <EntityKey(1)>
  Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
    Get
      Return WF_TP
    End Get
    Set(value As Decimal)
      WF_TP = value
    End Set
  End Property

  Public Property WF_TP_VERSION As Decimal
  ''' <summary>
  ''' VERSION aliases WF_TP_VERSION, so either name changes the same key value.
  ''' </summary>
  <EntityKey(2)>
  Public Property VERSION As Decimal Implements IConfEntityWithNumericId.VERSION
    Get
      Return WF_TP_VERSION
    End Get
    Set(value As Decimal)
      WF_TP_VERSION = value
    End Set
  End Property

#End Region

  Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
  Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

#Region "What"

  Public Property WHAT As String Implements IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Once WHAT equals the NONE description, every later assignment, including Nothing, is
      ' silently dropped, so marking an entity NONE cannot be undone through this setter.
      If Me.mWHAT = RnD.Common.Enums.What.NONE.GetDescription Then
        Return
      End If

      Me.mWHAT = value
    End Set
  End Property
  Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

#End Region

#Region "Transaction log and event log"
  '  Transaction/Event log

  Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

  Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Language"

  Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
    Get
      ' With a language delegate the last value set through SHORT_DESC is returned; without one,
      ' the main stored value is returned.
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return SHORT_DESC_COMPUTED
      Else
        Return SHORT_DESC_MAIN
      End If
    End Get
    Set(value As String)
      ' Blank or whitespace-only text is normalized to Nothing, so an empty description is stored
      ' as null rather than as spaces.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing

      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' The delegate receives the SHORT_DESC metadata entry for this class; Single throws if the
        ' cache has no entry or more than one entry with that name.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfTp").Single(Function(x) x.Name = "SHORT_DESC"), value, Me)
      Else
        SHORT_DESC_MAIN = value
      End If

      ' The computed value is updated in both modes, while SHORT_DESC_MAIN is left unchanged when
      ' a delegate is set.
      SHORT_DESC_COMPUTED = value

    End Set
  End Property

  Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
    Get
      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        Return DESCRIPTION_COMPUTED
      Else
        Return DESCRIPTION_MAIN
      End If
    End Get
    Set(value As String)
      ' Same normalization as SHORT_DESC: whitespace-only input becomes Nothing.
      If String.IsNullOrWhiteSpace(value) Then value = Nothing

      If UpdateLanguageInstanceDelegate IsNot Nothing Then
        ' Same lookup as SHORT_DESC, using the DESCRIPTION metadata entry; it throws if that entry
        ' is absent or duplicated.
        UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfTp").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
      Else
        DESCRIPTION_MAIN = value
      End If

      ' DESCRIPTION_COMPUTED always ends up holding the last value set, which is what the getter
      ' returns in delegate mode.
      DESCRIPTION_COMPUTED = value

    End Set
  End Property

  ''' <summary>
  ''' The presence of this delegate is the single switch between computed and main values for both
  ''' descriptions.
  ''' </summary>
  Private _AddLanguageInstanceDelegate As AddLanguageInstance
  <IgnoreSerialization>
  Public Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Get
      Return _AddLanguageInstanceDelegate
    End Get
    Set(value As AddLanguageInstance)
      _AddLanguageInstanceDelegate = value
    End Set
  End Property

  <IgnoreDataMember>
  Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
    Get
      ' The result is a new list on each call, so adding to it does not attach anything; use
      ' AttachLanguageEntity to add a language row.
      Return RndvWfTpLang.Cast(Of ILanguageEntity).ToList
    End Get
  End Property
  Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
    ' A Nothing argument is ignored, and an argument of any other type than RndvWfTpLang makes
    ' DirectCast throw InvalidCastException.
    If aLangEntity IsNot Nothing Then RndvWfTpLang.Add(DirectCast(aLangEntity, RndvWfTpLang))
  End Sub
#End Region

#Region "Navigation"

  ''' <summary>
  ''' These collections are overridable so the data layer can substitute its own implementations;
  ''' the constructor only supplies the initial empty sets.
  ''' </summary>
  Public Overridable Property RndvWf As ICollection(Of RndvWf)
  Public Overridable Property RndvWfTpIp As ICollection(Of RndvWfTpIp)
  Public Overridable Property RndvWfTpAu As ICollection(Of RndvWfTpAu)
  <AccessRightObject>
  <ConfigurationalAccessRightObject>
  Public Overridable Property RndvWfTpAc As ICollection(Of RndvWfTpAc)
  Public Overridable Property RndvWfTpLang As ICollection(Of RndvWfTpLang)

  Public Overridable Property RndvSs As RndvSs
  Public Overridable Property RndvLc As RndvLc

#End Region

  Public Overrides Function ToString() As String
    ' The text comes from RnDConnection.GetStringFunction applied to this instance, so any change
    ' to that shared function changes how every such entity prints.
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

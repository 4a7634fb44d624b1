' Defines the persisted RndvUp entity. It is tagged as ObjectType.UserProfile, names RndvUpHs and
' RndvUpHsDetails as its history types, and is keyed by UP plus VERSION. Its flag values are
' stored as raw strings behind protected setters. Typed NullableBool or AllowModify properties
' convert them on every read and write, so callers work with the typed form. Lifecycle, status,
' effective-date, description and audit data are exposed through the shared interfaces it
' implements, and the entity serves as its own auditable record.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Helpers

<Attributes.ObjectType(RnD.Common.Enums.ObjectType.UserProfile, 72)>
<HistoryTable(GetType(RndvUpHs))>
<HistoryDetails(GetType(RndvUpHsDetails))>
Public Class RndvUp
  Inherits BaseEntity
  Implements IEntityWithLifecycle
  Implements RnD.Common.History.IAuditable
  Implements RnD.Common.Interfaces.IHasAuditableEntity
  Implements RnD.Common.Interfaces.IDeactivatableEntity
  Implements RnD.Common.Interfaces.IHasSequence
  Implements RnD.Common.Interfaces.IEntityWithEffectiveDates
  Implements RnD.Common.Interfaces.IStatusChangingEntity
  Implements RnD.Common.Interfaces.IHasDescriptions
  Implements RnD.Common.Interfaces.IEntityWithLastComment

    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
  ''' <summary>
  ''' Starts every child collection empty, so related rows can be added to a new, unsaved instance
  ''' without a null check.
  ''' </summary>
  Public Sub New()
    Me.RndvUpUss = New HashSet(Of RndvUpUs)
    Me.RndvUpAu = New HashSet(Of RndvUpAu)
    Me.RndvUpTk = New HashSet(Of RndvUpTk)
    Me.RndvLcFaUps = New HashSet(Of RndvLcFaUp)
  End Sub

  ''' <summary>
  ''' UP and VERSION together form the key, ordered 1 then 2, so rows with the same UP differ only
  ''' by VERSION.
  ''' </summary>
  <EntityKey(1)>
  Public Property UP As Decimal

  <EntityKey(2)>
  Public Property VERSION As Decimal

  Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
  Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

  Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
  Public Property DESCR_DOC As String
  Public Property DESCR_DOC_VERSION As Nullable(Of Decimal)

  Public Property CHG_PWD As String
  Public Property DEFINE_MENU As String
  Public Property CONFIRM_CHG_SS As String

  Public Property LANGUAGE As String
  Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
  Public Property UP_CLASS As String

  Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
  Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
  Public Property SS As Nullable(Of Decimal) Implements IStatusChangingEntity.SS

  ''' <summary>
  ''' Raw stored text for LOG_HS. The typed property writes GetDescription of the chosen
  ''' NullableBool here and parses it back with ConvertNullableBool on each read, so the two never
  ''' drift apart.
  ''' </summary>
  Private _LOG_HS_STR As String

  ''' <summary>
  ''' Marked Obsolete with a protected setter, so outside code can read the raw text but must write
  ''' through LOG_HS.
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
      Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
    End Get
    Set(value As NullableBool)
      LOG_HS_STR = value.GetDescription()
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
  ''' Uses the same string-backed pattern, but converts with ConvertAllowModify. This typed value is
  ''' what IEntityWithLifecycle consumers see.
  ''' </summary>
  Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
    Get
      Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
    End Get
    Set(value As AllowModify)
      ALLOW_MODIFY_STR = value.GetDescription()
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
      Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription()
    End Set
  End Property

  ''' <summary>
  ''' Allocated on first read, so the getter never returns Nothing. Each instance keeps its own
  ''' list.
  ''' </summary>
  Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
    Get
      If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
      Return mLifeCycleEvaluationPath
    End Get
  End Property
  Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

  Private Property mWHAT As String

  Public Property WHAT As String Implements RnD.Common.History.IAuditable.WHAT
    Get
      Return mWHAT
    End Get
    Set(value As String)
      ' Parses as (mWHAT = LC_RELATED description) = False. Once WHAT holds the LC_RELATED text,
      ' every later assignment is ignored. For example, setting WHAT to LC_RELATED and then to any
      ' other value still leaves LC_RELATED.
      If mWHAT = RnD.Common.Enums.What.LC_RELATED.GetDescription() = False Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ

  ''' <summary>
  ''' True on every new instance until a caller sets it otherwise.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

  ''' <summary>
  ''' Returns the entity itself, so consumers of IHasAuditableEntity reach WHAT, TR_SEQ, EV_SEQ and
  ''' EnableHistory on this same object.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property


  ''' <summary>
  ''' Overridable navigation properties can be overridden by Entity Framework proxies. RndvSs is a
  ''' single reference, and the other four are collections.
  ''' </summary>
  Public Overridable Property RndvUpUss As ICollection(Of RndvUpUs)
  Public Overridable Property RndvSs As RndvSs
  Public Overridable Property RndvUpAu As ICollection(Of RndvUpAu)
  Public Overridable Property RndvUpTk As ICollection(Of RndvUpTk)
  Public Overridable Property RndvLcFaUps As ICollection(Of RndvLcFaUp)

  ''' <summary>
  ''' The text form comes from RnDConnection.GetStringFunction rather than being built from these
  ''' fields here.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

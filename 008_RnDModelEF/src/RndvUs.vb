' Defines the persisted RndvUs entity. It is tagged as ObjectType.User, names RndvUsHs and
' RndvUsHsDetails as its history types, and is keyed by US alone. It follows the RndvUp layout:
' flags are stored as raw strings behind protected setters and handled through typed NullableBool
' or AllowModify properties. It also carries lifecycle, status, effective-date and audit members,
' and it serves as its own auditable record. USERNAME doubles as the description. Unlike RndvUp,
' it does not implement IHasSequence or IEntityWithLastComment, and it carries many more related
' collections.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.Attributes
Imports RnD.Common.Helpers
Imports RnD.Common.History

<Attributes.ObjectType(RnD.Common.Enums.ObjectType.User, 73)>
<HistoryTable(GetType(RndvUsHs))>
<HistoryDetails(GetType(RndvUsHsDetails))>
Public Class RndvUs
  Inherits BaseEntity
  Implements IEntityWithLifecycle
  Implements RnD.Common.History.IAuditable
  Implements RnD.Common.Interfaces.IHasAuditableEntity
  Implements RnD.Common.Interfaces.IDeactivatableEntity
  Implements RnD.Common.Interfaces.IEntityWithEffectiveDates
  Implements RnD.Common.Interfaces.IStatusChangingEntity
  Implements RnD.Common.Interfaces.IHasDescriptions

    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
  ''' <summary>
  ''' Allocates all fourteen collection properties empty, including the two executor sets, so adding
  ''' to any of them on a new instance finds a collection. RndvContact and RndvSs stay unset.
  ''' </summary>
  Public Sub New()

    Me.RndvUsAu = New HashSet(Of RndvUsAu)
    Me.RndvSpApproval = New HashSet(Of RndvSpApproval)
    Me.RndvSc = New HashSet(Of RndvSc)
    Me.RndvRq = New HashSet(Of RndvRq)
    Me.RndvDc = New HashSet(Of RndvDc)
    Me.RndvWs = New HashSet(Of RndvWs)
    Me.RndvScMe = New HashSet(Of RndvScMe)
    Me.RndvUsCm = New HashSet(Of RndvUsCm)
    Me.RndvLcFaUs = New HashSet(Of RndvLcFaUs)
    Me.RndvSch = New HashSet(Of RndvSch)
    Me.RndvUsLp = New HashSet(Of RndvUsLp)
    Me.RndvSp = New HashSet(Of RndvSp)


    ''заповнюємо, що б не було List(Of RndvScMe).Add(RndvScMe) -> Exception: List Is Nothing
    RndvScMeExecutor = New HashSet(Of RndvScMe)
    RndvScMePlannedExecutor = New HashSet(Of RndvScMe)
  End Sub

  ''' <summary>
  ''' US is the only key part. With no VERSION, there is one row per US value.
  ''' </summary>
  <EntityKey(1)>
  Public Property US As Decimal

  ''' <summary>
  ''' Mapped to IHasDescriptions.DESCRIPTION, so generic description code reads and writes the user
  ''' name through this property. SHORT_DESC is separate.
  ''' </summary>
  Public Property USERNAME As String Implements IHasDescriptions.DESCRIPTION

  Public Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM
  Public Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

  ''' <summary>
  ''' Raw stored text for IS_TEMPLATE. The typed property stores GetDescription of the NullableBool
  ''' here and converts it back with ConvertNullableBool on each read.
  ''' </summary>
  Private _IS_TEMPLATE_STR As String

  ''' <summary>
  ''' Obsolete with a protected setter, so the raw text can be read but changes go through
  ''' IS_TEMPLATE.
  ''' </summary>
  <Obsolete>
  Public Property IS_TEMPLATE_STR As String
    Get
      Return _IS_TEMPLATE_STR
    End Get
    Protected Set(value As String)
      _IS_TEMPLATE_STR = value
    End Set
  End Property

  Public Property IS_TEMPLATE As NullableBool
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
    End Get
    Set(value As NullableBool)
      IS_TEMPLATE_STR = value.GetDescription()
    End Set
  End Property

  ''' <summary>
  ''' LOG_HS uses the same string-backed NullableBool conversion as IS_TEMPLATE.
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
  ''' Converted with ConvertAllowModify instead of ConvertNullableBool. It is exposed to lifecycle
  ''' code through IEntityWithLifecycle.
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

  ''' <summary>
  ''' Backs IDeactivatableEntity.ACTIVE, so a value set through that interface ends up stored as
  ''' ACTIVE_STR text.
  ''' </summary>
  Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
    End Get
    Set(value As NullableBool)
      ACTIVE_STR = value.GetDescription()
    End Set
  End Property

  ''' <summary>
  ''' NAMED_USER and EXTERNAL below repeat the same string-backed NullableBool pattern, each with
  ''' its own backing field.
  ''' </summary>
  Private _NAMED_USER_STR As String

  <Obsolete>
  Public Property NAMED_USER_STR As String
    Get
      Return _NAMED_USER_STR
    End Get
    Protected Set(value As String)
      _NAMED_USER_STR = value
    End Set
  End Property

  Public Property NAMED_USER As NullableBool
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(NAMED_USER_STR)
    End Get
    Set(value As NullableBool)
      NAMED_USER_STR = value.GetDescription()
    End Set
  End Property

  Private _EXTERNAL_STR As String

  <Obsolete>
  Public Property EXTERNAL_STR As String
    Get
      Return _EXTERNAL_STR
    End Get
    Protected Set(value As String)
      _EXTERNAL_STR = value
    End Set
  End Property

  Public Property EXTERNAL As NullableBool
    Get
      Return Enums.EdmFunctions.ConvertNullableBool(EXTERNAL_STR)
    End Get
    Set(value As NullableBool)
      EXTERNAL_STR = value.GetDescription()
    End Set
  End Property

  ''' <summary>
  ''' LC and LC_VERSION feed IEntityWithLifecycle, and SS feeds IStatusChangingEntity. All three
  ''' stay Nothing until assigned.
  ''' </summary>
  Public Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
  Public Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
  Public Property SS As Nullable(Of Decimal) Implements IStatusChangingEntity.SS

  ''' <summary>
  ''' Allocated on first read, so callers never receive Nothing. Friend limits access to this
  ''' assembly.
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
      ' Reads as (mWHAT = LC_RELATED description) = False. After WHAT holds the LC_RELATED text,
      ' any further assignment leaves it unchanged. For example, setting LC_RELATED and then
      ' another value still reads LC_RELATED.
      If mWHAT = RnD.Common.Enums.What.LC_RELATED.GetDescription() = False Then
        mWHAT = value
      End If
    End Set
  End Property

  Public Property WHAT_DESCRIPTION As String Implements RnD.Common.History.IAuditable.WHAT_DESCRIPTION

  Public Property TR_SEQ As Decimal Implements RnD.Common.History.IAuditable.TR_SEQ
  Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ

  ''' <summary>
  ''' True on every new instance until a caller changes it.
  ''' </summary>
  Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

  ''' <summary>
  ''' Returns the entity itself, so audit code sees WHAT and the sequence fields on this object.
  ''' </summary>
  Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
    Get
      Return Me
    End Get
  End Property

  ''' <summary>
  ''' RndvContact and RndvSs are single references. Every other navigation property here is a
  ''' collection, and the constructor allocates all of them.
  ''' </summary>
  Public Overridable Property RndvContact As RndvContact
  Public Overridable Property RndvUsAu As ICollection(Of RndvUsAu)
  Public Overridable Property RndvSs As RndvSs
  Public Overridable Property RndvSpApproval As ICollection(Of RndvSpApproval)

  Public Overridable Property RndvSc As ICollection(Of RndvSc)
  Public Overridable Property RndvRq As ICollection(Of RndvRq)
  Public Overridable Property RndvDc As ICollection(Of RndvDc)
  Public Overridable Property RndvWs As ICollection(Of RndvWs)
  ''' <summary>
  ''' RndvScMe, RndvScMeExecutor and RndvScMePlannedExecutor are three separate collections of the
  ''' same row type, so adding a row to one does not add it to the others.
  ''' </summary>
  Public Overridable Property RndvScMe As ICollection(Of RndvScMe)
  Public Overridable Property RndvUsCm As ICollection(Of RndvUsCm)
  Public Overridable Property RndvLcFaUs As ICollection(Of RndvLcFaUs)
  Public Overridable Property RndvSch As ICollection(Of RndvSch)
  Public Overridable Property RndvUsLp As ICollection(Of RndvUsLp)
  Public Overridable Property RndvSp As ICollection(Of RndvSp)

  'додаємо, що б не було List(Of RndvScMe).Add(RndvScMe) -> Exception: List Is Nothing
  Public Overridable Property RndvScMeExecutor As ICollection(Of RndvScMe)
  Public Overridable Property RndvScMePlannedExecutor As ICollection(Of RndvScMe)

  ''' <summary>
  ''' The text form is produced by RnDConnection.GetStringFunction, not assembled here.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return RnDConnection.GetStringFunction(Me)
  End Function

End Class

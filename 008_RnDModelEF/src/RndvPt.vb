' Maps one protocol row, keyed by PT plus VERSION, to an Entity Framework entity and exposes it
' through the application's access-right, lifecycle, audit, attribute, activation and
' effective-date interfaces. Flag-like columns are held as raw strings in protected-set *_STR
' properties. A typed property of the same base name converts that string to an enum on read and
' writes the enum's description back on write, so both views share one stored value. Collection
' navigations are created empty in the constructor, and the access-right interface reads from the
' RndvPtAc collection and the AR property. Audit state lives on the entity itself, which reports
' itself as its own auditable entity.
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices

Imports RnD.Common
Imports RnD.Common.Enums

<Attributes.ObjectType(ObjectType.Protocol, 39)>
<Attributes.HistoryTable(GetType(RndvPtHs))>
Partial Public Class RndvPt
    Inherits BaseEntity
    Implements Common.Interfaces.IEntityWithAccessRights, Common.Interfaces.IEntityWithLifecycle, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IEntityWithAttributes, Common.Interfaces.IDeactivatableEntity, Common.Interfaces.IHasSequence, Common.Interfaces.IEntityWithEffectiveDates, Common.Interfaces.IStatusChangingEntity, Common.Interfaces.IEntityWithLastComment

    ''' <summary>
    ''' Each collection navigation starts as an empty HashSet, so children can be added to and
    ''' enumerated on a newly built protocol without null checks. The single-reference navigations
    ''' RndvLc and RndvSs are not set here.
    ''' </summary>
    Public Sub New()
        Me.RndvPtAc = New HashSet(Of RndvPtAc)
        Me.RndvSd = New HashSet(Of RndvSd)
        Me.RndvPtCellIp = New HashSet(Of RndvPtCellIp)
        Me.RndvPtCellPp = New HashSet(Of RndvPtCellPp)
        Me.RndvPtCellSt = New HashSet(Of RndvPtCellSt)
        Me.RndvPtCs = New HashSet(Of RndvPtCs)
        Me.RndvPtCsCn = New HashSet(Of RndvPtCsCn)
        Me.RndvPtAu = New HashSet(Of RndvPtAu)
        Me.RndvPtIp = New HashSet(Of RndvPtIp)
        Me.RndvPtTp = New HashSet(Of RndvPtTp)
    End Sub

#Region "IEntityWithAccessRights Members"

    ''' <summary>
    ''' This is a private interface implementation, reachable only through IEntityWithAccessRights.
    ''' It delegates to AR, which reads and writes AR_STR, so all three views stay in step.
    ''' </summary>
    Private Property AccessRight() As Common.Enums.AccessRight Implements Common.Interfaces.IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(ByVal value As Common.Enums.AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list on each call from RndvPtAc, so adding to or removing from the result does
    ''' not change the navigation collection. Cast throws InvalidCastException if any element does
    ''' not implement IAccessRightEntity.
    ''' </summary>
    Private ReadOnly Property AccessRights() As System.Collections.Generic.IEnumerable(Of Common.Interfaces.IAccessRightEntity) Implements Common.Interfaces.IEntityWithAccessRights.AccessRights
        Get
            Return RndvPtAc.Cast(Of Common.Interfaces.IAccessRightEntity).ToList
        End Get
    End Property

#End Region

#Region "Others"

    ''' <summary>
    ''' PT and VERSION together form the entity key, ordered 1 then 2, so rows sharing a PT are told
    ''' apart by VERSION.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property PT() As Decimal

    <Attributes.EntityKey(2)>
    Public Property VERSION() As Decimal


#End Region

    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_FROM

    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements Common.Interfaces.IEntityWithEffectiveDates.EFFECTIVE_TILL

    Public Property DESCRIPTION() As String

    Public Property DESCR_DOC() As String

    Public Property DESCR_DOC_VERSION() As System.Nullable(Of Decimal)

    ''' <summary>
    ''' Backing field for the stored string. The public property is marked Obsolete, and its setter
    ''' is Protected, so only this class and subclasses can write raw text.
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
    ''' Typed view over IS_TEMPLATE_STR. The getter parses the stored text with ConvertNullableBool
    ''' on every read, and the setter stores value.GetDescription(), so a value that is assigned and
    ''' read back round-trips through the string. Shadows hides any BaseEntity member of the same
    ''' name from calls made through this type.
    ''' </summary>
    Public Shadows Property IS_TEMPLATE() As Common.Enums.NullableBool
        Get
            Return EF.Enums.EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            IS_TEMPLATE_STR = value.GetDescription()
        End Set
    End Property

    Public Property CONFIRM_USERID() As String

    Public Property NR_PLANNED_SD() As Nullable(Of Decimal)

    Private _FREQ_TP_STR As String
    <Obsolete()>
    Public Property FREQ_TP_STR() As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(ByVal value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same string-backed pattern as IS_TEMPLATE, converting FREQ_TP_STR through
    ''' ConvertFrequencyType. FREQ_VAL and FREQ_UNIT are plain properties stored beside it.
    ''' </summary>
    Public Shadows Property FREQ_TP() As Common.Enums.FrequencyType
        Get
            Return EF.Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(ByVal value As Common.Enums.FrequencyType)
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property FREQ_VAL() As Decimal

    Public Property FREQ_UNIT() As String

    Private _INVERT_FREQ_STR As String
    <Obsolete()>
    Public Property INVERT_FREQ_STR() As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(ByVal value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property

    Public Shadows Property INVERT_FREQ() As Common.Enums.NullableBool
        Get
            Return EF.Enums.EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property

    Public Property LAST_SCHED() As System.Nullable(Of DateTimeOffset)

    Public Property LAST_CNT() As Decimal

    Public Property LAST_VAL() As String

    Public Property LABEL_FORMAT() As String

    Public Property PLANNED_RESPONSIBLE() As System.Nullable(Of Decimal)

    Public Property SD_UC() As String

    Public Property SD_LC() As System.Nullable(Of Decimal)

    Public Property SD_LC_VERSION() As System.Nullable(Of Decimal)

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
    ''' This is the three-state form of the pattern and satisfies IEntityWithAttributes. It parses
    ''' with ConvertThreeState into a ThreeState value rather than a NullableBool.
    ''' </summary>
    Public Shadows Property INHERIT_AU As Common.Enums.ThreeState Implements Common.Interfaces.IEntityWithAttributes.INHERIT_AU
        Get
            Return EF.Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(ByVal value As Common.Enums.ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property

    Public Property INHERIT_GK() As String

    Public Property LAST_COMMENT() As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT

    Public Property PT_CLASS() As String

    Public Property LC() As System.Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.LC

    Public Property LC_VERSION() As Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.LC_VERSION

    Public Property SS() As Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.SS

    Public Property SHORT_DESC() As String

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

    Public Shadows Property LOG_HS() As Common.Enums.NullableBool
        Get
            Return EF.Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            LOG_HS_STR = value.GetDescription()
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
    ''' The lifecycle interface reads and writes the modify setting through this typed property, so
    ''' any change lands in ALLOW_MODIFY_STR.
    ''' </summary>
    Public Shadows Property ALLOW_MODIFY As Common.Enums.AllowModify Implements Common.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EF.Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As Common.Enums.AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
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
    ''' Activation flag for IDeactivatableEntity. Setting it writes the NullableBool's description
    ''' into ACTIVE_STR.
    ''' </summary>
    Public Shadows Property ACTIVE As Common.Enums.NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
        Get
            Return EF.Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As Common.Enums.NullableBool)
            ACTIVE_STR = value.GetDescription()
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
    ''' Public typed access right backed by AR_STR. The private AccessRight property forwards here.
    ''' </summary>
    Public Shadows Property AR() As Common.Enums.AccessRight
        Get
            Return EF.Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As Common.Enums.AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Created lazily on first read and then reused, so every caller of LifeCycleEvaluationPath
    ''' gets, and appends to, the same list for the life of this object.
    ''' </summary>
    Private mLifeCycleEvaluationPath As Generic.List(Of Nullable(Of Decimal)) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath() As Generic.List(Of Nullable(Of Decimal)) Implements Common.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New Generic.List(Of Nullable(Of Decimal))
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Holds the raw audit action. It stays Nothing until WHAT is first assigned.
    ''' </summary>
    Private Property mWHAT() As String

    Public Overloads Property WHAT() As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once the stored value equals the description of What.WH_CREA, every later assignment
            ' is silently dropped. For example, if WHAT is set to the WH_CREA description and then
            ' to another action's description, WHAT still returns the WH_CREA description. Any
            ' other stored value can be replaced freely.
            If mWHAT <> Common.Enums.What.WH_CREA.GetDescription() Then mWHAT = value
        End Set
    End Property

    Public Overloads Property WHAT_DESCRIPTION() As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Overloads Property TR_SEQ() As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Overloads Property EV_SEQ() As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' Starts as True on each new instance and is exposed to consumers through IAuditable.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable object, so IHasAuditableEntity consumers read WHAT, TR_SEQ,
    ''' EV_SEQ and EnableHistory straight from this instance.
    ''' </summary>
    ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The attribute marks RndvPtAc as the access-right collection, which is the same collection
    ''' AccessRights casts and copies. Navigation properties are Overridable so Entity Framework
    ''' proxy types can override them for lazy loading.
    ''' </summary>
    <Attributes.AccessRightObject()>
    Public Overridable Property RndvPtAc() As ICollection(Of RndvPtAc)

    Public Overridable Property RndvSd() As ICollection(Of RndvSd)

    ''' <summary>
    ''' Unlike the collections, this single-reference navigation is not set in the constructor. It
    ''' is Nothing until it is assigned or loaded.
    ''' </summary>
    Public Overridable Property RndvLc() As RndvLc

    Public Overridable Property RndvPtCellIp() As ICollection(Of RndvPtCellIp)

    Public Overridable Property RndvPtCellPp() As ICollection(Of RndvPtCellPp)

    Public Overridable Property RndvPtCellSt() As ICollection(Of RndvPtCellSt)

    Public Overridable Property RndvPtCs() As ICollection(Of RndvPtCs)

    Public Overridable Property RndvPtCsCn() As ICollection(Of RndvPtCsCn)

    Public Overridable Property RndvPtAu() As ICollection(Of RndvPtAu)

    Public Overridable Property RndvPtIp() As ICollection(Of RndvPtIp)

    Public Overridable Property RndvSs() As RndvSs

    Public Overridable Property RndvPtTp() As ICollection(Of RndvPtTp)

    ''' <summary>
    ''' The display text comes from RnDConnection.GetStringFunction, which is passed this entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

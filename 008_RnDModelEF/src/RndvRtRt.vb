' Three entity classes share one four-part composite key. The main class stores its enum-valued
' settings as text through obsolete string properties, converting them on each read and write with
' EdmFunctions. It also carries assignment-frequency state and reports itself as its own audit
' target. The two detail classes repeat the key and hold one property's old and new value per
' transaction and event sequence. The second detail class extends the key with AU and AUSEQ.
Imports RnD.Common
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' These attributes tie the entity to RndvHs for history rows and to RndvRtRtHsDetails for detail
''' rows; RndvRtRtHsDetails is declared below with the same key.
''' </summary>
<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtRtHsDetails))>
Public Class RndvRtRt
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity, IHasAssignmentFrequency, IEntityWithAttributes

    ' Key
    <EntityKey(1)>
    Public Property RT As Decimal
    ''' <summary>
    ''' EntityKey numbers fix each part's place in the composite key, and both detail classes repeat
    ''' the parts in this order.
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property RT_CHILD As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal

    ' Attributes
    Public Property NR_PLANNED_RQ As Decimal?
    ''' <summary>
    ''' DELAY has no unit of its own; read it together with DELAY_UNIT further down.
    ''' </summary>
    Public Property DELAY As Decimal

    ''' <summary>
    ''' This backing field holds the persisted text, and FREQ_TP reads and writes only through it.
    ''' </summary>
    Private _FREQ_TP_STR As String
    ''' <summary>
    ''' The setter is Protected and the member is Obsolete, so outside code changes the value
    ''' through FREQ_TP instead.
    ''' </summary>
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
    ''' Each read converts the stored text with ConvertFrequencyType, and each write stores the
    ''' enum's GetDescription text. A value survives a round trip only if that description is text
    ''' the converter accepts.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
    Public Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT

    Private _INVERT_FREQ_STR As String
    <Obsolete>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property
    ''' <summary>
    ''' This follows the same pattern as FREQ_TP, converting INVERT_FREQ_STR to a NullableBool on
    ''' every read.
    ''' </summary>
    Public Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
        Get
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' LAST_SCHED, LAST_CNT and LAST_VAL are plain stored values that satisfy
    ''' IHasAssignmentFrequency; no conversion is involved.
    ''' </summary>
    Public Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
    Public Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
    Public Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL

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
    ''' This uses the same text-backed pattern, and it is the member that satisfies
    ''' IEntityWithAttributes.
    ''' </summary>
    Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property
    Public Property RQ_UC As String
    ''' <summary>
    ''' Nullable, so the row can carry no child version at all.
    ''' </summary>
    Public Property RT_CHILD_VERSION As Decimal?

    Private _DELAY_UNIT_STR As String
    <Obsolete>
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the frequency members, DELAY_UNIT implements no interface, but it uses the same
    ''' conversion through DELAY_UNIT_STR.
    ''' </summary>
    Public Property DELAY_UNIT As DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property
    Public Property POSITION As Decimal

    ''' <summary>
    ''' This private auto property backs WHAT and starts as Nothing.
    ''' </summary>
    Private Property mWHAT() As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once mWHAT holds the description of What.Object, later assignments are ignored and
            ' that value sticks. Any other value, including the initial Nothing, can still be
            ' overwritten.
            If Not (mWHAT = Global.RnD.Common.Enums.What.Object.GetDescription()) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ' History
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History is on by default, and callers turn it off per instance by setting False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returning Me means code reaching the entity through IHasAuditableEntity audits this same
    ''' object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Formatting is delegated to RnDConnection.GetStringFunction, as in both detail classes.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' The property is Overridable so Entity Framework proxies can supply the related RndvRt
    ''' lazily.
    ''' </summary>
    Public Overridable Property ChildRequestTemplate As RndvRt
End Class

' -------------------------------------------------------------------------------------------------
Public Class RndvRtRtAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ' Key
    <EntityKey(1)>
    Public Property RT As Decimal
    ''' <summary>
    ''' AU and AUSEQ extend the key to six parts, so several detail rows can share one parent row's
    ''' four key values.
    ''' </summary>
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property RT_CHILD As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    <EntityKey(5)>
    Public Property AU As Decimal
    <EntityKey(6)>
    Public Property AUSEQ As Decimal

    ' History
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    ''' <summary>
    ''' PROPERTY is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' This key matches the main class exactly, and it is the type named by that class's HistoryDetails
''' attribute.
''' </summary>
Public Class RndvRtRtHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

    ' Key
    <EntityKey(1)>
    Public Property RT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property RT_CHILD As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal

    ' History
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Represents a PR assigned to a PP version, with context keys, unit and format, delay, assignment
' frequency state and an optional MT link. Enum-like values are stored as strings in obsolete
' properties with protected setters. Typed properties expose those values, converting through
' EdmFunctions on every read and storing the enum's description on every write. The entity is its
' own auditable object: its history goes to RndvPp with details in RndvPpPrHsDetails. WHAT locks
' once it holds the Dummy marker.
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Constants
Imports RnD.Model.EF.Enums

<HistoryTable(GetType(RndvPpHs))>
<HistoryDetails(GetType(RndvPpPrHsDetails))>
Public Class RndvPpPr
    Inherits BaseEntity
    Implements Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.AssignmentFrequency.IHasAssignmentFrequency, Common.Interfaces.IEntityWithAttributes, Common.Interfaces.IConfigurationalEntityWithContext, Common.Interfaces.IConfigurationalAssociationEntityWithVersioning

#Region " MANDATORY PROPERTIES "
    ''' <summary>
    ''' The key is PP, VERSION, PR and SEQ in that order, so the same PR can appear more than once
    ''' under one PP version as long as SEQ differs.
    ''' </summary>
    <EntityKey(1)>
    Public Property PP As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal Implements Common.Interfaces.IConfigurationalAssociationEntityWithVersioning.VERSION
    Public Property CONTEXT As Decimal Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT
    Public Property CONTEXT_KEY1 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY1
    Public Property CONTEXT_KEY2 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY2
    Public Property CONTEXT_KEY3 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY3
    Public Property CONTEXT_KEY4 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY4
    Public Property CONTEXT_KEY5 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY5
    <EntityKey(9)>
    Public Property PR As Decimal
    Public Property PR_VERSION As Nullable(Of Decimal)
    <EntityKey(11)>
    Public Property SEQ As Decimal
    Public Property NR_MEASUR As Decimal

#End Region

    Public Property UNIT As String
    Public Property FORMAT As String
    Public Property DELAY As Decimal
    Public Property IS_PP As String

#Region " DEPRECATED FREQUENCY IMPLEMENTATION "

    ''' <summary>
    ''' Backing text for the frequency type; FREQ_TP_STR can be set only from this class or a
    ''' derived one, so other callers change it through FREQ_TP.
    ''' </summary>
    Private _FREQ_TP_STR As String

    ''' <value>String persisted frequency type</value>
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

    <Obsolete>
    Public Property FREQ_TP As Common.Enums.FrequencyType Implements Common.AssignmentFrequency.IHasAssignmentFrequency.FREQ_TP
        Get
            ' Converted from the stored text on each read with nothing cached, so a change to
            ' FREQ_TP_STR shows up here at once.
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As Common.Enums.FrequencyType)
            ' Stores the enum's description text rather than its numeric value; the getter turns
            ' that text back through ConvertFrequencyType.
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property FREQ_VAL As Decimal Implements Common.AssignmentFrequency.IHasAssignmentFrequency.FREQ_VAL
    Public Property FREQ_UNIT As String Implements Common.AssignmentFrequency.IHasAssignmentFrequency.FREQ_UNIT


    Private _INVERT_FREQ_STR As String

    ''' <value>String persisted invert flag</value>
    <Obsolete>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property

    <Obsolete>
    Public Property INVERT_FREQ As NullableBool Implements Common.AssignmentFrequency.IHasAssignmentFrequency.INVERT_FREQ
        Get
            ' Same string-backed pattern as FREQ_TP, with a NullableBool read from and written to
            ' INVERT_FREQ_STR as description text.
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Kept as raw text with no typed wrapper or conversion.
    ''' </summary>
    Public Property ST_BASED_FREQ As String
    Public Property LAST_SCHED As Nullable(Of DateTimeOffset) Implements Common.AssignmentFrequency.IHasAssignmentFrequency.LAST_SCHED
    Public Property LAST_CNT As Decimal Implements Common.AssignmentFrequency.IHasAssignmentFrequency.LAST_CNT
    Public Property LAST_VAL As String Implements Common.AssignmentFrequency.IHasAssignmentFrequency.LAST_VAL

    Private _INHERIT_AU_STR As String

    ''' <value>String persisted three state</value>
    <Obsolete>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property

    <Obsolete>
    Public Property INHERIT_AU As ThreeState Implements Common.Interfaces.IEntityWithAttributes.INHERIT_AU
        Get
            ' Follows the same pattern, with a three-state value instead of a plain boolean.
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property
#End Region

    Public Property MT As Nullable(Of Decimal)
    Public Property MT_VERSION As Nullable(Of Decimal)
    Public Property MT_NR_MEASUR As Nullable(Of Decimal)

    Private _DELAY_UNIT_STR As String

    ''' <summary>
    ''' The property is string because:
    ''' 1. We want to make enum from DelayUnit.Minutes / Hours / Days
    ''' 2. The database stores string at DELAY_UNIT_STR colomn with another Length of the strint in DELAY_UNIT_STR at DB than in DelayUnit enum.
    ''' </summary>
    <Obsolete> ' for Serialisation Only
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the frequency wrappers, this typed property is not marked obsolete, so callers set
    ''' the delay unit here while DELAY_UNIT_STR stays for storage.
    ''' </summary>
    Public Property DELAY_UNIT As DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property


    Private _ALLOW_ADD_STR As String

    <Obsolete> ' for Serialisation Only
    Public Property ALLOW_ADD_STR As String
        Get
            Return _ALLOW_ADD_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ADD_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Uses ConvertNullableBool, the same converter as INVERT_FREQ.
    ''' </summary>
    Public Property ALLOW_ADD As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ADD_STR)
        End Get
        Set(value As NullableBool)
            ALLOW_ADD_STR = value.GetDescription()
        End Set
    End Property
    Public Property POSITION As Decimal

    ''' <summary>
    ''' Private backing store for WHAT, declared as an auto-property rather than a field.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Dummy description, every later set is ignored: after WHAT is set
            ' to the Dummy text, assigning any other value leaves it unchanged. Before that, any
            ' value is accepted, the Dummy text included.
            If mWHAT = Common.Enums.What.Dummy.GetDescription Then Exit Property
            mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

#Region " AUDIT "
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    ''' <summary>
    ''' History is on for each new instance until a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Returns the entity itself, so code that asks for the audit target records changes against
    ''' this row.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Related context, PP and PR rows reached from this assignment.
    ''' </summary>
    Public Overridable Property RndvContext As RndvContext

    Public Overridable Property RndvPp As RndvPp

    Public Overridable Property RndvPr As RndvPr

    ''' <summary>
    ''' The text form is built by the shared RnDConnection.GetStringFunction, not here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

' Holds one audited row under a five-part key, PT, VERSION, IP, IP_VERSION and SEQ, recording
' flags, a frequency setting and the fields LAST_SCHED, LAST_CNT and LAST_VAL. Several flags are
' stored as text in obsolete *_STR properties with protected setters. Typed properties convert
' that text to ThreeState, FrequencyType or NullableBool on read and write the enum's description
' on set. History is on from construction, RndvPtHs is the named history type, and WHAT keeps one
' marker value fixed once set.
#If NET5_0_OR_GREATER = False Then
Imports System.Data.Objects.DataClasses
#End If
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces

<Global.RnD.Model.EF.Attributes.HistoryTable(GetType(RndvPtHs))>
Public Class RndvPtIp
    Inherits BaseEntity
    Implements Common.IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IEntityWithAttributes

    Private _PT As Decimal

    Private _VERSION As Decimal

    Private _IP As Decimal

    Private _IP_VERSION As Decimal

    Private _SEQ As Decimal

    Private _IS_PROTECTED_STR As String

    Private _HIDDEN_STR As String

    Private _FREQ_TP_STR As String

    Private _FREQ_VAL As Decimal

    Private _FREQ_UNIT As String

    Private _INVERT_FREQ_STR As String

    Private _LAST_SCHED As Nullable(Of DateTimeOffset)

    Private _LAST_CNT As Decimal

    Private _LAST_VAL As String

    Private _INHERIT_AU_STR As String

    Private _mWHAT As String

    ''' <summary>
    ''' Enables history for each new instance, since the auto-property would otherwise start False.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

    <Global.RnD.Model.EF.Attributes.EntityKey(1)>
    Public Property PT As Decimal
        Get
            Return _PT
        End Get
        Set(value As Decimal)
            _PT = Value
        End Set
    End Property

    <Global.RnD.Model.EF.Attributes.EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(value As Decimal)
            _VERSION = Value
        End Set
    End Property

    <Global.RnD.Model.EF.Attributes.EntityKey(3)>
    Public Property IP As Decimal
        Get
            Return _IP
        End Get
        Set(value As Decimal)
            _IP = Value
        End Set
    End Property

    <Global.RnD.Model.EF.Attributes.EntityKey(4)>
    Public Property IP_VERSION As Decimal
        Get
            Return _IP_VERSION
        End Get
        Set(value As Decimal)
            _IP_VERSION = Value
        End Set
    End Property

    ''' <summary>
    ''' SEQ completes the key, so the same IP and IP_VERSION can appear more than once under one PT
    ''' version when their SEQ values differ.
    ''' </summary>
    <Global.RnD.Model.EF.Attributes.EntityKey(5)>
    Public Property SEQ As Decimal
        Get
            Return _SEQ
        End Get
        Set(value As Decimal)
            _SEQ = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw stored text. The setter is Protected, so outside code changes it only through
    ''' IS_PROTECTED, and the Obsolete attribute makes the compiler warn on direct use.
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
    ''' Reading passes the stored text to ConvertThreeState, and writing stores
    ''' value.GetDescription(). For example, assigning a ThreeState member puts that member's
    ''' description into IS_PROTECTED_STR, and reading back yields that member only if
    ''' ConvertThreeState recognises the same text.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete>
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
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription()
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
    ''' Same text-backed pattern as IS_PROTECTED, but converted with ConvertFrequencyType. FREQ_VAL
    ''' and FREQ_UNIT are stored separately and are not checked against this type here.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property FREQ_VAL As Decimal
        Get
            Return _FREQ_VAL
        End Get
        Set(value As Decimal)
            _FREQ_VAL = Value
        End Set
    End Property

    Public Property FREQ_UNIT As String
        Get
            Return _FREQ_UNIT
        End Get
        Set(value As String)
            _FREQ_UNIT = Value
        End Set
    End Property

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
    ''' Uses ConvertNullableBool and NullableBool rather than ThreeState, and the stored form is
    ''' still the enum's description text.
    ''' </summary>
    Public Property INVERT_FREQ As NullableBool
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Nullable, so a row can hold no LAST_SCHED at all, whereas LAST_CNT is a plain Decimal that
    ''' defaults to zero.
    ''' </summary>
    Public Property LAST_SCHED As Nullable(Of DateTimeOffset)
        Get
            Return _LAST_SCHED
        End Get
        Set(value As Nullable(Of DateTimeOffset))
            _LAST_SCHED = Value
        End Set
    End Property

    Public Property LAST_CNT As Decimal
        Get
            Return _LAST_CNT
        End Get
        Set(value As Decimal)
            _LAST_CNT = Value
        End Set
    End Property

    Public Property LAST_VAL As String
        Get
            Return _LAST_VAL
        End Get
        Set(value As String)
            _LAST_VAL = Value
        End Set
    End Property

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
    ''' Implements IEntityWithAttributes.INHERIT_AU, so code working through that interface reads
    ''' and writes the same INHERIT_AU_STR text as direct callers.
    ''' </summary>
    Public Overloads Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return RnD.Model.EF.Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property

    Private Property mWHAT As String
        Get
            Return _mWHAT
        End Get
        Set
            _mWHAT = Value
        End Set
    End Property

    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the wide-format marker description, assignments return early. mWHAT
            ' is written only here, so the marker stays for the life of the instance.
            If mWHAT = Global.RnD.Common.Enums.What.show_all_reference_attributes_in_wide_format.GetDescription() Then return
            mWHAT = value
        End Set
    End Property

    Public Overloads Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Overloads Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Overloads Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Overloads Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable object, so interface callers and direct callers share one
    ''' set of audit fields.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#Region "ToString Override"

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

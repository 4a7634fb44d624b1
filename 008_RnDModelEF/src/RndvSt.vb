' Links an RT record at a given VERSION to an ST record at position SEQ, and defines two
' per-property history-detail types. RndvRtSt keeps its frequency, delay and attribute-inheritance
' settings in text columns and exposes them as enums. It converts on each read with EdmFunctions
' and writes back the enum's description. Its HistoryTable and HistoryDetails attributes name
' RndvRtHs and RndvRtStHsDetails. Each detail class records one changed property as PROPERTY,
' OLD_VALUE and NEW_VALUE, under the association's key columns plus the TR_SEQ and EV_SEQ sequence
' numbers.
Imports System.Dynamic
Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Language
Imports RnD.Common.Authorization
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.ReferenceData
Imports RnD.Common.Contexts
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports LorriVio.Logger
Imports System.Data.Entity.Core.Objects
Imports System.ComponentModel

''' <summary>
''' RndvRtHs takes the history row and RndvRtStHsDetails the per-property rows. The detail type's
''' key columns mirror RT, VERSION, ST and SEQ here.
''' </summary>
<HistoryTable(GetType(RndvRtHs)),
HistoryDetails(GetType(RndvRtStHsDetails))>
Public Class RndvRtSt

    Inherits BaseEntity
    Implements IAuditEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IHasAssignmentFrequency
    Implements IEntityWithAttributes
    Implements IConfigurationalAssociationEntityWithVersioning

    ''' <summary>
    ''' Describes if this entity is enabled for history.
    ''' </summary>
    Public Property EnableHistory As Boolean = True _
    Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Gets the instance of the IAuditableEntity interface if the class implements this interface.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable _
      Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    <EntityKey(1)> Property RT As Decimal
    <EntityKey(2)> Property VERSION As Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION
    <EntityKey(3)> Property ST As Decimal
    ''' <summary>
    ''' ST_VERSION is nullable and outside the key, so a link can exist without naming a version of
    ''' the ST record.
    ''' </summary>
    Property ST_VERSION As Decimal?
    ''' <summary>
    ''' Because SEQ is part of the key, one RT version can hold the same ST more than once, told
    ''' apart by SEQ.
    ''' </summary>
    <EntityKey(5)> Property SEQ As Decimal
    Property NR_PLANNED_SC As Decimal?
    Property DELAY As Decimal

    ''' <summary>
    ''' Backing text for FREQ_TP. FREQ_TP converts it with EdmFunctions.ConvertFrequencyType and
    ''' writes the enum description back.
    ''' </summary>
    Private _FREQ_TP_STR As String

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
    ''' Nothing is cached: each read reconverts the stored text, so a change written through
    ''' FREQ_TP_STR shows up on the next read.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' FREQ_VAL, FREQ_UNIT and INVERT_FREQ complete the IHasAssignmentFrequency settings alongside
    ''' FREQ_TP.
    ''' </summary>
    Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
    Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT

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
    ''' Stored as text in INVERT_FREQ_STR. ConvertNullableBool maps it on read, and GetDescription
    ''' produces the text on write.
    ''' </summary>
    Public Property INVERT_FREQ As NullableBool _
    Implements IHasAssignmentFrequency.INVERT_FREQ
        Get
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' LAST_SCHED is nullable, so a row can carry no recorded schedule time while LAST_CNT and
    ''' LAST_VAL still hold values.
    ''' </summary>
    Property LAST_SCHED As Nullable(Of DateTimeOffset) Implements IHasAssignmentFrequency.LAST_SCHED
    Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
    Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL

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
    ''' ThreeState kept as text in INHERIT_AU_STR, following the same convert-on-read,
    ''' description-on-write pattern.
    ''' </summary>
    Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription
        End Set
    End Property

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
    ''' Unlike the other enum properties here, DELAY_UNIT implements no interface member, but it
    ''' uses the same text-column conversion.
    ''' </summary>
    Public Property DELAY_UNIT As DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription
        End Set
    End Property

    Property POSITION As Decimal

    ''' <summary>
    ''' Backing value for WHAT; callers go through WHAT so the Anything lock applies.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' After the What.Anything description is stored, further assignments are ignored; any
            ' other current value is overwritten.
            If Not mWHAT = Global.RnD.Common.Enums.What.Anything.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ, IAuditable.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ, IAuditable.EV_SEQ

    Public Overrides Function toString() As String
        ' Text formatting is delegated to RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Gets or sets the strucura assignement .
    ''' </summary>
    ''' <value>The parents.</value>
    Overridable Property RndvSt As RndvSt

    ''' <summary>
    ''' Gets or sets the revision assignement.
    ''' </summary>
    ''' <value>The children.</value>
    Overridable Property RndvRt As RndvRt

End Class

''' <summary>
''' Per-property history detail keyed like the association plus AU and AUSEQ. Each row stores one
''' property name with its old and new value as text.
''' </summary>
Public Class RndvRtStAuHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property ST As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    <EntityKey(5)>
    Public Property AU As Decimal
    <EntityKey(6)>
    Public Property AUSEQ As Decimal
    Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' The name is bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' The detail type named by RndvRtSt's HistoryDetails attribute. Each row is keyed by RT, VERSION,
''' ST and SEQ and records one changed property with its old and new text values.
''' </summary>
Public Class RndvRtStHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

    <EntityKey(1)>
    Public Property RT As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property ST As Decimal
    <EntityKey(4)>
    Public Property SEQ As Decimal
    Property TR_SEQ As Decimal Implements IAuditEntity.TR_SEQ
    Property EV_SEQ As Decimal Implements IAuditEntity.EV_SEQ
    Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
    Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
    Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE

    Public Overrides Function ToString() As String
        ' Text formatting is delegated to RnDConnection.GetStringFunction, as in the other entity
        ' classes.
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

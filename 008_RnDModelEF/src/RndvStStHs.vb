' Defines two entity classes. RndvStSt is a row keyed by ST, VERSION, ST_CHILD and SEQ that
' carries frequency, delay and inheritance settings and the audit fields. RndvStStHsDetails
' records a single property change as old and new string values under the same four key parts.
' Several settings are stored as strings and exposed through typed enum properties that convert on
' each get and set, so the string is the only state. The audit members let RndvStSt act as its own
' IAuditable, and the class attributes name the history and details types tied to it.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.AssignmentFrequency
Imports RnD.Model.EF.Attributes

''' <summary>
''' The attributes tie this entity to RndvStHs as its history type and to RndvStStHsDetails for
''' per-property change rows.
''' </summary>
<HistoryTable(GetType(RndvStHs))>
<HistoryDetails(GetType(RndvStStHsDetails))>
Public Class RndvStSt
    Inherits BaseEntity
    Implements IEntity
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements AssignmentFrequency.IHasAssignmentFrequency
    Implements IEntityWithAttributes

#Region " Property: EnableHistory "
    ''' <summary>
    ''' Starts as True on each new instance, so it stays on until a caller sets it to False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

#Region " Property: ST "
    ''' <summary>
    ''' Key ordinals 1, 2, 3 and 5 order the composite key across ST, VERSION, ST_CHILD and SEQ;
    ''' ST_CHILD_VERSION is nullable and carries no key attribute.
    ''' </summary>
    <EntityKey(1)>
    Public Property ST As Decimal
#End Region

#Region " Property: VERSION "
    <EntityKey(2)>
    Public Property VERSION As Decimal
#End Region

#Region " Property: ST_CHILD "
    <EntityKey(3)>
    Public Property ST_CHILD As Decimal
#End Region

#Region " Property: ST_CHILD_VERSION "
    Public Property ST_CHILD_VERSION As Decimal?
#End Region

#Region " Property: SEQ "
    <EntityKey(5)>
    Public Property SEQ As Decimal
#End Region

#Region " Property: NR_PLANNED_ST "
    Public Property NR_PLANNED_ST As Decimal?
#End Region

#Region " Property: DELAY "
    Public Property DELAY As Decimal
#End Region

#Region " Property: FREQ_TP_STR "
    ''' <summary>
    ''' Only this field holds the frequency type; FREQ_TP converts it both ways and stores nothing
    ''' of its own.
    ''' </summary>
    Private _FREQ_TP_STR As String
    ''' <summary>
    ''' The Obsolete attribute makes the compiler warn on outside use, and the Protected setter
    ''' forces outside writes through FREQ_TP.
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
#End Region

#Region " Property: FREQ_TP "
    Public Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
        Get
            ' Recomputed from the stored string on every read, so a change to FREQ_TP_STR shows up
            ' in FREQ_TP at once.
            Return Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            ' Stores the enum's description text, so a value round-trips only if
            ' ConvertFrequencyType maps that text back to the same member.
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property
#End Region

#Region " Property: FREQ_VAL "
    Public Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
#End Region

#Region " Property: FREQ_UNIT "
    Public Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT
#End Region

#Region " Property: INVERT_FREQ_STR "
    ''' <summary>
    ''' Holds the only state for INVERT_FREQ, in the same string-backed pattern as FREQ_TP_STR.
    ''' </summary>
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
#End Region

#Region " Property: INVERT_FREQ "
    Public Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
        Get
            ' Converted from the string on each read, so no cached NullableBool can drift from the
            ' stored value.
            Return Enums.EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property
#End Region

#Region " Property: LAST_SCHED "
    Public Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
#End Region

#Region " Property: LAST_CNT "
    Public Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
#End Region

#Region " Property: LAST_VAL "
    Public Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL
#End Region

#Region " Property: INHERIT_AU_STR "
    ''' <summary>
    ''' String backing for INHERIT_AU; outside code writes it only through the typed property
    ''' because the setter is Protected.
    ''' </summary>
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
#End Region

#Region " Property: INHERIT_AU "
    Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            ' Exposed through IEntityWithAttributes as a ThreeState, while persistence deals only
            ' with the string.
            Return Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property
#End Region

#Region " Property: ST_UC "
    Public Property ST_UC As String
#End Region

#Region " Property: DELAY_UNIT_STR "
    ''' <summary>
    ''' String backing for DELAY_UNIT, following the same pattern as the other string-backed
    ''' settings.
    ''' </summary>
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
#End Region

#Region " Property: DELAY_UNIT "
    Public Property DELAY_UNIT As DelayUnit
        Get
            ' Not part of any implemented interface, unlike the other converted settings, and
            ' converted through ConvertDelayUnit on every get.
            Return Enums.EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property
#End Region

#Region " Property: POSITION "
    Public Property POSITION As Decimal
#End Region


#Region "Property : WHAT "
    ''' <summary>
    ''' Private so that every write has to pass through the guard in the WHAT setter.
    ''' </summary>
    Private Property mWHAT As String
    Public Overloads Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once the stored value equals the HistoryRemoval description, further sets are
            ' ignored. Setting that description and then any other text leaves the description in
            ' place.
            If mWHAT <> RnD.Common.Enums.What.HistoryRemoval.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property
#End Region

#Region " Property: WHAT_DESCRIPTION "
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
#End Region

#Region " Property: TR_SEQ "
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
#End Region

#Region " Property: EV_SEQ "
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
#End Region

#Region " Navigation Properties "

    ''' <summary>
    ''' Overridable so a derived proxy can override it to load the related RndvSt on demand.
    ''' </summary>
    Public Overridable Property ChildSampleTemplate As RndvSt

#End Region

    Public Overrides Function ToString() As String
        ' Formatting is delegated to RnDConnection.GetStringFunction, so every entity here prints
        ' the same way.
        Return RnDConnection.GetStringFunction(Me)
    End Function

#Region " Property: AuditableEntity "
    ''' <summary>
    ''' Returns Me, so the entity is its own audit target and no separate object is needed.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

End Class

''' <summary>
''' Each row describes one changed property, keyed by the same four values as RndvStSt, here with
''' consecutive ordinals 1 to 4.
''' </summary>
Public Class RndvStStHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements IExtendedAuditEntity

#Region " Property: ST "
    <EntityKey(1)>
    Public Property ST As Decimal
#End Region

#Region " Property: VERSION "
    <EntityKey(2)>
    Public Property VERSION As Decimal
#End Region

#Region " Property: ST_CHILD "
    <EntityKey(3)>
    Public Property ST_CHILD As Decimal
#End Region

#Region " Property: SEQ "
    <EntityKey(4)>
    Public Property SEQ As Decimal
#End Region

#Region " Property: TR_SEQ "
    Public Property TR_SEQ As Decimal Implements IExtendedAuditEntity.TR_SEQ
#End Region

#Region " Property: EV_SEQ "
    Public Property EV_SEQ As Decimal Implements IExtendedAuditEntity.EV_SEQ
#End Region

#Region " Property: PROPERTY "
    ''' <summary>
    ''' The brackets are required because PROPERTY is a Visual Basic keyword. The property holds the
    ''' name of the changed member.
    ''' </summary>
    Public Property [PROPERTY] As String Implements IExtendedAuditEntity.[PROPERTY]
#End Region

#Region " Property: OLD_VALUE "
    ''' <summary>
    ''' Old and new values are kept as strings whatever the original property type.
    ''' </summary>
    Public Property OLD_VALUE As String Implements IExtendedAuditEntity.OLD_VALUE
#End Region

#Region " Property: NEW_VALUE "
    Public Property NEW_VALUE As String Implements IExtendedAuditEntity.NEW_VALUE
#End Region


    Public Overrides Function ToString() As String
        ' Uses the same shared formatter as RndvStSt.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

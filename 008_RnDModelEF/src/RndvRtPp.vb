' Models a configuration row that ties an RT and VERSION to a PP, with ordering, delay, context
' keys and frequency-scheduling fields, plus a companion class for per-property change records.
' Each enum-typed property is stored as text in an obsolete string property: its getter converts
' the text through EdmFunctions, and its setter writes the enum's GetDescription text. The main
' class turns on history tracking when it is constructed, and its attributes name RndvRtHs as its
' history table and RndvRtPpHsDetails as its detail type. The detail class repeats the main
' identifying fields as keys and adds the changed property name with its old and new values.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity
Imports System.ComponentModel

<HistoryTable(GetType(RndvRtHs))>
<HistoryDetails(GetType(RndvRtPpHsDetails))>
Public Class RndvRtPp
    Inherits BaseEntity

    Implements IEntity
    Implements Common.History.IAuditable
    Implements Common.Interfaces.IHasAuditableEntity
    Implements AssignmentFrequency.IHasAssignmentFrequency
    Implements Common.Interfaces.IEntityWithAttributes
    Implements Common.Interfaces.IConfigurationalEntityWithContext

    ''' <summary>
    ''' Every new instance starts with history enabled. EnableHistory is an ordinary settable
    ''' property, so a caller can switch it off after construction.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
    End Sub

    ''' <summary>
    ''' The EntityKey numbers order the keys RT, VERSION, PP and SEQ. SEQ is numbered 11, while the
    ''' detail class uses 4 to 9 for the context fields and 10 for SEQ.
    ''' </summary>
    <EntityKey(1)>
    Public Property RT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property PP As Decimal

    Public Property PP_VERSION As Decimal?
    ''' <summary>
    ''' The context fields here only satisfy IConfigurationalEntityWithContext. In the detail class
    ''' they are part of the key.
    ''' </summary>
    Public Property CONTEXT As Decimal Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT
    Public Property CONTEXT_KEY1 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY1
    Public Property CONTEXT_KEY2 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY2
    Public Property CONTEXT_KEY3 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY3
    Public Property CONTEXT_KEY4 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY4
    Public Property CONTEXT_KEY5 As String Implements Common.Interfaces.IConfigurationalEntityWithContext.CONTEXT_KEY5

    <EntityKey(11)>
    Public Property SEQ As Decimal
    Public Property DELAY As Decimal

    ''' <summary>
    ''' This holds the stored text for FREQ_TP. The setter is protected and the property is marked
    ''' obsolete, so outside code is steered toward the typed FREQ_TP property.
    ''' </summary>
    Private _FREQ_TP_STR As String
    <System.Obsolete()>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

    Public Property FREQ_TP As Common.Enums.FrequencyType Implements AssignmentFrequency.IHasAssignmentFrequency.FREQ_TP
        Get
            Return EF.Enums.EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As Common.Enums.FrequencyType)
            ' A round trip works only if ConvertFrequencyType accepts the same text that
            ' GetDescription produces for each FrequencyType value.
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property
    Public Property FREQ_VAL As Decimal Implements AssignmentFrequency.IHasAssignmentFrequency.FREQ_VAL
    Public Property FREQ_UNIT As String Implements AssignmentFrequency.IHasAssignmentFrequency.FREQ_UNIT

    Private _INVERT_FREQ_STR As String
    <System.Obsolete()>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property

    ''' <summary>
    ''' This follows the same pattern as FREQ_TP, converting through ConvertNullableBool on read and
    ''' writing the description text on write.
    ''' </summary>
    Public Property INVERT_FREQ As Common.Enums.NullableBool Implements AssignmentFrequency.IHasAssignmentFrequency.INVERT_FREQ
        Get
            Return EF.Enums.EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property

    Public Property LAST_SCHED As DateTimeOffset? Implements AssignmentFrequency.IHasAssignmentFrequency.LAST_SCHED
    'Determines how many periods were scheduled against the Last scheduled (not passed) value
    Public Property LAST_CNT As Decimal Implements AssignmentFrequency.IHasAssignmentFrequency.LAST_CNT
    Public Property LAST_VAL As String Implements AssignmentFrequency.IHasAssignmentFrequency.LAST_VAL

    Private _INHERIT_AU_STR As String
    <System.Obsolete()>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property

    ''' <summary>
    ''' INHERIT_AU satisfies IEntityWithAttributes rather than the frequency interface. It uses the
    ''' same string-backed conversion, via ConvertThreeState.
    ''' </summary>
    Public Property INHERIT_AU As Common.Enums.ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return EF.Enums.EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As Common.Enums.ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property

    Private _DELAY_UNIT_STR As String
    <System.Obsolete()>
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' DELAY_UNIT pairs with DELAY and belongs to no interface. It is backed by DELAY_UNIT_STR and
    ''' converted through ConvertDelayUnit.
    ''' </summary>
    Public Property DELAY_UNIT As Common.Enums.DelayUnit
        Get
            Return EF.Enums.EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As Common.Enums.DelayUnit)
            DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Assignments are accepted until the stored value equals the description of
            ' What.Version. For example, after WHAT is set to that description, any later
            ' assignment is ignored, so a version marker cannot be overwritten.
            If mWHAT <> Common.Enums.What.Version.GetDescription Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' Returning Me makes the entity its own audited object for IHasAuditableEntity consumers.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' String formatting is delegated to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
''' <summary>
''' Each instance records one changed property of a RndvRtPp row, keyed by that row's identifying
''' and context fields and holding the old and new values as strings.
''' </summary>
Public Class RndvRtPpHsDetails
    Inherits BaseEntity
    Implements IEntity
    Implements Common.History.IExtendedAuditEntity
    <EntityKey(1)>
    Public Property RT As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal
    <EntityKey(3)>
    Public Property PP As Decimal
    ''' <summary>
    ''' The context fields are keys here, so two change records differing only in a context key are
    ''' distinct rows.
    ''' </summary>
    <EntityKey(4)>
    Public Property CONTEXT As Decimal
    <EntityKey(5)>
    Public Property CONTEXT_KEY1 As String
    <EntityKey(6)>
    Public Property CONTEXT_KEY2 As String
    <EntityKey(7)>
    Public Property CONTEXT_KEY3 As String
    <EntityKey(8)>
    Public Property CONTEXT_KEY4 As String
    <EntityKey(9)>
    Public Property CONTEXT_KEY5 As String
    <EntityKey(10)>
    Public Property SEQ As Decimal

    ''' <summary>
    ''' These mirror the TR_SEQ and EV_SEQ auditable fields on RndvRtPp.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.TR_SEQ
    Public Property EV_SEQ As Decimal Implements Common.History.IExtendedAuditEntity.EV_SEQ

    ''' <summary>
    ''' The brackets are required because Property is a Visual Basic keyword.
    ''' </summary>
    Public Property [PROPERTY] As String Implements Common.History.IExtendedAuditEntity.PROPERTY

    Public Property OLD_VALUE As String Implements Common.History.IExtendedAuditEntity.OLD_VALUE

    Public Property NEW_VALUE As String Implements Common.History.IExtendedAuditEntity.NEW_VALUE

    ''' <summary>
    ''' Formatting goes through the same RnDConnection.GetStringFunction as the main class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

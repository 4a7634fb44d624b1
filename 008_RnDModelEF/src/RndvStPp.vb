' Defines a configurational association row linking an ST to a PP, plus two history-detail row
' types that share its key fields. The main class keeps three flags as raw strings in obsolete
' properties and exposes typed views over them: each read converts through EdmFunctions, and each
' write stores the enum's GetDescription text. Its class attributes name RndvStHs as the history
' table and RndvStPpHsDetails as the details type. RndvStPpAuHsDetails adds AU and AUSEQ to that
' details key. All three classes build ToString through RnDConnection.GetStringFunction, and both
' detail classes hold TR_SEQ, EV_SEQ, a property string and old and new value strings.
Option Strict On
Option Explicit On
Option Infer On

Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.EntityClasses
Imports RnD.Model.EF.Enums
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Model.Common.Attributes
Imports RnD.Model.Common.Interfaces


''' <summary>
''' Business Object for Entity: RndvStPp
''' </summary>
''' <remarks>This object provides full encapsulated access to the entity.</remarks>
<HistoryTable(GetType(RndvStHs)),
 HistoryDetails(GetType(RndvStPpHsDetails))>
Public Class RndvStPp
    Inherits BaseEntity
    Implements IEntity, IAuditable, IHasAuditableEntity, IHasAssignmentFrequency,
        IEntityWithAttributes,
        IConfigurationalEntityWithContext,
        IConfigurationalAssociationEntityWithVersioning

#Region "Enable/Disable History Logging"

    ''' <summary>
    ''' Gets or sets True when historylogging is enabled
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

    ''' <summary>
    ''' Returns the instance itself, so anything reached through IHasAuditableEntity reads and
    ''' writes this same object's EnableHistory, WHAT and TR_SEQ/EV_SEQ values.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "Properties"

    ''' <summary>
    ''' The key order numbers on this class are 1 (ST), 2 (VERSION), 3 (PP) and 11 (SEQ). The
    ''' context fields carry no EntityKey here, unlike in both detail classes, where they are keys 4
    ''' through 9.
    ''' </summary>
    <EntityKey(1)>
    Public Property ST() As System.Decimal
        Get
            Return _ST
        End Get
        Set(ByVal Value As Decimal)
            _ST = Value
        End Set
    End Property
    Private _ST As Decimal

    ''' <summary>The Configurational entities version.</summary>
    <EntityKey(2)>
    Public Property VERSION() As System.Decimal Implements IConfigurationalAssociationEntityWithVersioning.VERSION

    ''' <summary>
    ''' PP is key part 3. The separate nullable PP_VERSION records the referenced PP's version and
    ''' is not part of the key.
    ''' </summary>
    <EntityKey(3)>
    Public Property PP() As System.Decimal
        Get
            Return _PP
        End Get
        Set(ByVal Value As Decimal)
            _PP = Value
        End Set
    End Property
    Private _PP As Decimal

    ''' <summary>The version of the referenced PP.</summary>
    Public Property PP_VERSION As Decimal?

    ''' <summary>
    ''' CONTEXT and the five CONTEXT_KEY strings are plain auto-properties for
    ''' IConfigurationalEntityWithContext. They have no validation and no key attribute on this
    ''' class.
    ''' </summary>
    Public Property CONTEXT() As System.Decimal Implements IConfigurationalEntityWithContext.CONTEXT
    Public Property CONTEXT_KEY1() As System.String Implements IConfigurationalEntityWithContext.CONTEXT_KEY1
    Public Property CONTEXT_KEY2() As System.String Implements IConfigurationalEntityWithContext.CONTEXT_KEY2
    Public Property CONTEXT_KEY3() As System.String Implements IConfigurationalEntityWithContext.CONTEXT_KEY3
    Public Property CONTEXT_KEY4() As System.String Implements IConfigurationalEntityWithContext.CONTEXT_KEY4
    Public Property CONTEXT_KEY5() As System.String Implements IConfigurationalEntityWithContext.CONTEXT_KEY5

    ''' <summary>
    ''' SEQ is the last key part (11), so rows with the same ST, VERSION and PP are told apart by
    ''' their SEQ value. The detail classes number SEQ as key 10.
    ''' </summary>
    <EntityKey(11)>
    Public Property SEQ() As Decimal
        Get
            Return _SEQ
        End Get
        Set(ByVal Value As Decimal)
            _SEQ = Value
        End Set
    End Property

    Private _SEQ As Decimal

    ''' <summary>
    ''' Raw stored form of FREQ_TP. Its setter is protected, so code outside the class hierarchy
    ''' changes it only through the typed FREQ_TP property.
    ''' </summary>
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return Me._FREQ_TP_STR
        End Get
        Protected Set(ByVal Value As String)
            Me._FREQ_TP_STR = Value
        End Set
    End Property
    Private _FREQ_TP_STR As String

    Public Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
        Get
            ' Converts on every read rather than caching. The result for a Nothing or unrecognised
            ' string is whatever EdmFunctions.ConvertFrequencyType returns for it.
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(ByVal value As FrequencyType)
            ' Stores the enum's description text. A round trip therefore works only if
            ' ConvertFrequencyType accepts the same descriptions that GetDescription produces.
            FREQ_TP_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' FREQ_VAL, FREQ_UNIT and the LAST_* members are plain storage for IHasAssignmentFrequency.
    ''' Nothing in this class checks or derives them.
    ''' </summary>
    Public Property FREQ_VAL() As Decimal Implements IHasAssignmentFrequency.FREQ_VAL

    Public Property FREQ_UNIT() As String Implements IHasAssignmentFrequency.FREQ_UNIT

    ''' <summary>
    ''' Raw stored form of INVERT_FREQ, with a protected setter like the other obsolete string
    ''' columns.
    ''' </summary>
    <Obsolete>
    Public Property INVERT_FREQ_STR As String
        Get
            Return Me._INVERT_FREQ_STR
        End Get
        Protected Set(ByVal Value As String)
            Me._INVERT_FREQ_STR = Value
        End Set
    End Property
    Private _INVERT_FREQ_STR As String

    Public Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
        Get
            ' Re-parses the string into a NullableBool on each access through
            ' EdmFunctions.ConvertNullableBool. The setter writes the value's description back,
            ' following the same round-trip rule as FREQ_TP.
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(ByVal value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription()
        End Set
    End Property

    Public Property LAST_SCHED() As System.Nullable(Of System.DateTimeOffset) Implements IHasAssignmentFrequency.LAST_SCHED

    Public Property LAST_CNT() As Decimal Implements IHasAssignmentFrequency.LAST_CNT

    Public Property LAST_VAL() As String Implements IHasAssignmentFrequency.LAST_VAL

    ''' <summary>
    ''' Raw stored form of INHERIT_AU, which backs the IEntityWithAttributes.INHERIT_AU
    ''' implementation.
    ''' </summary>
    <Obsolete>
    Public Property INHERIT_AU_STR As String
        Get
            Return Me._INHERIT_AU_STR
        End Get
        Protected Set(ByVal Value As String)
            Me._INHERIT_AU_STR = Value
        End Set
    End Property
    Private _INHERIT_AU_STR As String

    Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            ' Maps the stored string to a ThreeState on every read. Assigning INHERIT_AU replaces
            ' the string with the ThreeState's description.
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(ByVal value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property


    ''' <summary>
    ''' POSITION is a plain stored number. It is neither a key part nor part of any interface on
    ''' this class.
    ''' </summary>
    Public Property POSITION() As Decimal
        Get
            Return Me._POSITION
        End Get
        Set(ByVal Value As Decimal)
            Me._POSITION = Value
        End Set
    End Property
    Private _POSITION As Decimal

    ''' <summary>
    ''' Private backing for WHAT. Only the WHAT setter below writes it, and that setter applies a
    ''' guard.
    ''' </summary>
    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return Me.mWHAT
        End Get
        Set(ByVal Value As String)
            ' Once the stored value equals the description of What.AttributeValue, every later
            ' assignment is silently dropped. For example, setting "A" and then the AttributeValue
            ' description stores both in turn, but a following set to "B" leaves the
            ' AttributeValue description in place.
            If (Me.mWHAT <> EnumExtensions.GetDescription(Global.RnD.Common.Enums.What.AttributeValue)) Then
                Me.mWHAT = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Plain audit text with no guard, so it can change even after WHAT has become fixed.
    ''' </summary>
    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' Gets or sets the <see cref="RndvContext">Context</see>
    ''' of the Entity.
    ''' </summary>
    Public Overridable Property RndvContext() As RndvContext

    ''' <summary>
    ''' Gets or sets the <see cref="RndvPp">PP</see>
    ''' of the Entity.
    ''' </summary>
    Public Overridable Property RndvPp() As RndvPp


    ''' <summary>
    ''' Delegates formatting to RnDConnection.GetStringFunction, so this class's text form matches
    ''' every other entity formatted that way.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

    ''' <summary>
    ''' Audit sequence numbers for IAuditable, held as plain storage. This class neither assigns nor
    ''' checks them.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region


End Class

''' <summary>
''' Business Object for History Details referencing RndvStPp and containing AU.
''' </summary>
''' <remarks>This object provides full encapsulated access to the History Details.</remarks>
Public Class RndvStPpAuHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"
    ''' <summary>
    ''' Keys 1 to 10 repeat the parent association's fields: ST, VERSION, PP, then CONTEXT and
    ''' CONTEXT_KEY1 to 5, then SEQ. AU and AUSEQ follow as keys 11 and 12.
    ''' </summary>
    <EntityKey(1)>
    Public Property ST() As System.Decimal
        Get
            Return Me._ST
        End Get
        Set(ByVal Value As Decimal)
            Me._ST = Value
        End Set
    End Property
    Private _ST As Decimal

    <EntityKey(2)>
    Public Property VERSION() As System.Decimal
        Get
            Return Me._VERSION
        End Get
        Set(ByVal Value As Decimal)
            Me._VERSION = Value
        End Set
    End Property
    Private _VERSION As Decimal

    <EntityKey(3)>
    Public Property PP() As System.Decimal
        Get
            Return Me._PP
        End Get
        Set(ByVal Value As Decimal)
            Me._PP = Value
        End Set
    End Property
    Private _PP As Decimal

    <EntityKey(4)>
    Public Property CONTEXT() As System.Decimal
        Get
            Return Me._CONTEXT
        End Get
        Set(ByVal Value As Decimal)
            Me._CONTEXT = Value
        End Set
    End Property
    Private _CONTEXT As Decimal

    <EntityKey(5)>
    Public Property CONTEXT_KEY1() As System.String
        Get
            Return Me._CONTEXT_KEY1
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY1 = Value
        End Set
    End Property
    Private _CONTEXT_KEY1 As String

    <EntityKey(6)>
    Public Property CONTEXT_KEY2() As System.String
        Get
            Return Me._CONTEXT_KEY2
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY2 = Value
        End Set
    End Property
    Private _CONTEXT_KEY2 As String

    <EntityKey(7)>
    Public Property CONTEXT_KEY3() As System.String
        Get
            Return Me._CONTEXT_KEY3
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY3 = Value
        End Set
    End Property
    Private _CONTEXT_KEY3 As String

    <EntityKey(8)>
    Public Property CONTEXT_KEY4() As System.String
        Get
            Return Me._CONTEXT_KEY4
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY4 = Value
        End Set
    End Property
    Private _CONTEXT_KEY4 As String

    <EntityKey(9)>
    Public Property CONTEXT_KEY5() As System.String
        Get
            Return Me._CONTEXT_KEY5
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY5 = Value
        End Set
    End Property
    Private _CONTEXT_KEY5 As String

    <EntityKey(10)>
    Public Property SEQ() As Decimal
        Get
            Return Me._SEQ
        End Get
        Set(ByVal Value As Decimal)
            Me._SEQ = Value
        End Set
    End Property
    Private _SEQ As Decimal

    ''' <summary>
    ''' AU and its sequence are key parts, so details for different AU values under the same parent
    ''' row are separate keyed rows.
    ''' </summary>
    <EntityKey(11)>
    Public Property AU() As Decimal
        Get
            Return Me._AU
        End Get
        Set(ByVal Value As Decimal)
            Me._AU = Value
        End Set
    End Property
    Private _AU As Decimal

    <EntityKey(12)>
    Public Property AUSEQ() As Decimal
        Get
            Return Me._AUSEQ
        End Get
        Set(ByVal Value As Decimal)
            Me._AUSEQ = Value
        End Set
    End Property
    Private _AUSEQ As Decimal

    ''' <summary>
    ''' The Implements clause can name IAuditEntity members only because IExtendedAuditEntity brings
    ''' that interface with it. The class declares IExtendedAuditEntity, not IAuditEntity.
    ''' </summary>
    Public Property TR_SEQ As System.Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As System.Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' Brackets are needed because PROPERTY is a Visual Basic keyword. The value, with OLD_VALUE
    ''' and NEW_VALUE, is kept as an unconverted string.
    ''' </summary>
    Public Property [PROPERTY]() As String Implements IExtendedAuditEntity.PROPERTY
        Get
            Return Me._PROPERTY
        End Get
        Set
            Me._PROPERTY = Value
        End Set
    End Property
    Private _PROPERTY As String

    Public Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
        Get
            Return Me._OLD_VALUE
        End Get
        Set
            Me._OLD_VALUE = Value
        End Set
    End Property
    Private _OLD_VALUE As String

    Public Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE
        Get
            Return Me._NEW_VALUE
        End Get
        Set
            Me._NEW_VALUE = Value
        End Set
    End Property
    Private _NEW_VALUE As String

#End Region

    ''' <summary>
    ''' Uses the same shared formatter as the main entity.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

''' <summary>
''' Business Object for History Details for RndvStPp.
''' </summary>
''' <remarks>This object provides full encapsulated access to the History Details.</remarks>
Public Class RndvStPpHsDetails
    Inherits BaseEntity
    Implements IEntity, IExtendedAuditEntity

#Region "Properties"
    ''' <summary>
    ''' Same ten-part key as RndvStPpAuHsDetails but without AU and AUSEQ. This is the details type
    ''' named by the HistoryDetails attribute on RndvStPp.
    ''' </summary>
    <EntityKey(1)>
    Public Property ST() As System.Decimal
        Get
            Return Me._ST
        End Get
        Set(ByVal Value As Decimal)
            Me._ST = Value
        End Set
    End Property
    Private _ST As Decimal

    <EntityKey(2)>
    Public Property VERSION() As System.Decimal
        Get
            Return Me._VERSION
        End Get
        Set(ByVal Value As Decimal)
            Me._VERSION = Value
        End Set
    End Property
    Private _VERSION As Decimal

    <EntityKey(3)>
    Public Property PP() As System.Decimal
        Get
            Return Me._PP
        End Get
        Set(ByVal Value As Decimal)
            Me._PP = Value
        End Set
    End Property
    Private _PP As Decimal

    <EntityKey(4)>
    Public Property CONTEXT() As System.Decimal
        Get
            Return Me._CONTEXT
        End Get
        Set(ByVal Value As Decimal)
            Me._CONTEXT = Value
        End Set
    End Property
    Private _CONTEXT As Decimal

    <EntityKey(5)>
    Public Property CONTEXT_KEY1() As System.String
        Get
            Return Me._CONTEXT_KEY1
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY1 = Value
        End Set
    End Property
    Private _CONTEXT_KEY1 As String

    <EntityKey(6)>
    Public Property CONTEXT_KEY2() As System.String
        Get
            Return Me._CONTEXT_KEY2
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY2 = Value
        End Set
    End Property
    Private _CONTEXT_KEY2 As String

    <EntityKey(7)>
    Public Property CONTEXT_KEY3() As System.String
        Get
            Return Me._CONTEXT_KEY3
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY3 = Value
        End Set
    End Property
    Private _CONTEXT_KEY3 As String

    <EntityKey(8)>
    Public Property CONTEXT_KEY4() As System.String
        Get
            Return Me._CONTEXT_KEY4
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY4 = Value
        End Set
    End Property
    Private _CONTEXT_KEY4 As String

    <EntityKey(9)>
    Public Property CONTEXT_KEY5() As System.String
        Get
            Return Me._CONTEXT_KEY5
        End Get
        Set(ByVal Value As String)
            Me._CONTEXT_KEY5 = Value
        End Set
    End Property
    Private _CONTEXT_KEY5 As String

    <EntityKey(10)>
    Public Property SEQ() As Decimal
        Get
            Return Me._SEQ
        End Get
        Set(ByVal Value As Decimal)
            Me._SEQ = Value
        End Set
    End Property
    Private _SEQ As Decimal

    ''' <summary>
    ''' Plain audit sequence storage, implemented through IExtendedAuditEntity in the same way as in
    ''' the AU details class.
    ''' </summary>
    Public Property TR_SEQ As System.Decimal Implements IAuditEntity.TR_SEQ
    Public Property EV_SEQ As System.Decimal Implements IAuditEntity.EV_SEQ
    ''' <summary>
    ''' Bracketed for the same keyword reason. Together with OLD_VALUE and NEW_VALUE, it carries one
    ''' property's old and new text per row.
    ''' </summary>
    Public Property [PROPERTY]() As String Implements IExtendedAuditEntity.PROPERTY
        Get
            Return Me._PROPERTY
        End Get
        Set
            Me._PROPERTY = Value
        End Set
    End Property
    Private _PROPERTY As String

    Public Property OLD_VALUE() As String Implements IExtendedAuditEntity.OLD_VALUE
        Get
            Return Me._OLD_VALUE
        End Get
        Set
            Me._OLD_VALUE = Value
        End Set
    End Property
    Private _OLD_VALUE As String

    Public Property NEW_VALUE() As String Implements IExtendedAuditEntity.NEW_VALUE
        Get
            Return Me._NEW_VALUE
        End Get
        Set
            Me._NEW_VALUE = Value
        End Set
    End Property
    Private _NEW_VALUE As String

#End Region

    ''' <summary>
    ''' Formats through RnDConnection.GetStringFunction like the other two classes.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

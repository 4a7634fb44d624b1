' Entity Framework entity for one equipment intervention row, identified by the composite key EQ,
' VERSION and INTERVENTION, with history tracking and a localizable description. When a language
' delegate is attached, DESCRIPTION writes go through that delegate; otherwise they go to
' DESCRIPTION_MAIN. Either way the last value is kept in DESCRIPTION_COMPUTED. The enum-typed
' FREQ_TP, INVERT_FREQ, WARN_UPFRONT and WARN_GRACE are stored as description strings in matching
' *_STR properties and converted back through EdmFunctions on read. WHAT stops accepting changes
' once it holds the overdue-corrective description.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Common.BaseClasses
Imports RnD.Common.MetaData
Imports RnD.Common.AssignmentFrequency

<ObjectType(ObjectType.EquipmentIntervention, 16)>
<HistoryTable(GetType(RndvEqHs))>
<HistoryDetails(GetType(RndvEqIntHsDetails))>
Public Class RndvEqInt
    Inherits BaseEntity
    Implements IHasLanguageEntity, IEventRules, IEntity, IHasSequence, IAuditable, IHasAuditableEntity, IHasAssignmentFrequency

    ''' <summary>
    ''' History is on by default, and the language collection starts empty, so AttachLanguageEntity
    ''' and LanguageView work on a fresh instance without a null check.
    ''' </summary>
    Public Sub New()
        'Constructor
        EnableHistory = True
        'End Constructor
        Me.RndvEqIntLang = New HashSet(Of RndvEqIntLang)
    End Sub

#Region "PROPERTIES"

    <IgnoreTrack()>
    <Column("DESCRIPTION")>
    Public Property DESCRIPTION As String
        Get
            ' With a delegate attached, the getter returns the value last assigned through
            ' DESCRIPTION rather than the stored main column.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalized, so "   " or "" is stored and passed on as Nothing instead
            ' of whitespace.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata lookup uses Single, so it throws unless the cache holds exactly one
                ' localizable property named DESCRIPTION for RndvEqInt.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvEqInt").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' This runs in both branches, so DESCRIPTION_COMPUTED always mirrors the last value
            ' assigned through DESCRIPTION.
            Me.DESCRIPTION_COMPUTED = value
        End Set
    End Property

#Region "PROPERTIES :: CALCULATED COLUMNS"


    ''' <summary>
    ''' Excluded from serialization; while it is Nothing, DESCRIPTION reads and writes
    ''' DESCRIPTION_MAIN directly.
    ''' </summary>
    <IgnoreSerialization()>
    Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList builds a new list, so adding to the returned collection does not change
            ' RndvEqIntLang; AttachLanguageEntity is the way to add entries.
            Return RndvEqIntLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing entity is silently ignored rather than added.
        If aLangEntity IsNot Nothing Then
            RndvEqIntLang.Add(aLangEntity)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The EntityKey ordinals 1 to 3 fix the key order as EQ, then VERSION, then INTERVENTION.
    ''' </summary>
    <EntityKey(1)>
    Public Property EQ As Decimal

    <EntityKey(2)>
    Public Property VERSION As Decimal

    <EntityKey(3)>
    Public Property INTERVENTION As String

    Public Property SEQ As Decimal?

    Private _DESCRIPTION_COMPUTED As String

    ''' <summary>
    ''' The protected setter keeps outside code from assigning this directly; the DESCRIPTION setter
    ''' keeps it in step.
    ''' </summary>
    <ObsoleteAttribute("Calculated Column. Used internally for LINQ expressions. Use property 'DESCRIPTION' instead.")>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String

    <ObsoleteAttribute("Calculated Column. Used internally for LINQ expressions. Use property 'DESCRIPTION' instead.")>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property SOP As String
    Public Property SOP_VERSION As Decimal?
    Public Property ST As Decimal?
    Public Property ST_VERSION As Decimal?
    Public Property MT As Decimal?
    Public Property MT_VERSION As Decimal?
    Public Property CAL_VAL As Double?
    Public Property CAL_COST As String
    Public Property CAL_TIME_VAL As Double?
    Public Property CAL_TIME_UNIT As String

    Private _FREQ_TP_STR As String

    ''' <summary>
    ''' Holds the description text of a FrequencyType value; FREQ_TP is the typed view over this
    ''' same string.
    ''' </summary>
    <ObsoleteAttribute("Calculated Column used only for XtraGrid sort & filter. Use property 'FREQ_TP' instead.")>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The getter parses the stored string with EdmFunctions.ConvertFrequencyType, and the setter
    ''' stores value.GetDescription, so a round trip only returns the original enum if those two
    ''' mappings agree.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType Implements IHasAssignmentFrequency.FREQ_TP
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
        End Set
    End Property

    Public Property FREQ_VAL As Decimal Implements IHasAssignmentFrequency.FREQ_VAL
    Public Property FREQ_UNIT As String Implements IHasAssignmentFrequency.FREQ_UNIT

    Private _INVERT_FREQ_STR As String

    <ObsoleteAttribute("Calculated Column used only for XtraGrid sort & filter. Use property 'INVERT_FREQ' instead.")>
    Public Property INVERT_FREQ_STR As String
        Get
            Return _INVERT_FREQ_STR
        End Get
        Protected Set(value As String)
            _INVERT_FREQ_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string-backed pattern as FREQ_TP, using NullableBool and ConvertNullableBool.
    ''' </summary>
    Public Property INVERT_FREQ As NullableBool Implements IHasAssignmentFrequency.INVERT_FREQ
        Get
            Return EdmFunctions.ConvertNullableBool(INVERT_FREQ_STR)
        End Get
        Set(value As NullableBool)
            INVERT_FREQ_STR = value.GetDescription
        End Set
    End Property

    Public Property LAST_SCHED As DateTimeOffset? Implements IHasAssignmentFrequency.LAST_SCHED
    Public Property LAST_VAL As String Implements IHasAssignmentFrequency.LAST_VAL
    Public Property LAST_CNT As Decimal Implements IHasAssignmentFrequency.LAST_CNT
    Public Property SUSPEND As String
    Public Property GRACE_VAL As Decimal?
    Public Property GRACE_UNIT As String
    Public Property SC As Decimal?
    Public Property PG As Decimal?
    Public Property PGNODE As Decimal?
    Public Property PA As Decimal?
    Public Property PANODE As Decimal?
    Public Property [ME] As Decimal?
    Public Property MENODE As Decimal?
    Public Property WARN_LEVEL As Decimal?

    Private _WARN_UPFRONT_STR As String

    <ObsoleteAttribute("Calculated Column used only for XtraGrid sort & filter. Use property 'WARN_UPFRONT' instead.")>
    Public Property WARN_UPFRONT_STR As String
        Get
            Return _WARN_UPFRONT_STR
        End Get
        Protected Set(value As String)
            _WARN_UPFRONT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' NotMapped, so only WARN_UPFRONT_STR reaches the database; this property just converts to and
    ''' from NullableBool.
    ''' </summary>
    <NotMapped()>
    Public Property WARN_UPFRONT As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(WARN_UPFRONT_STR)
        End Get
        Set(value As NullableBool)
            WARN_UPFRONT_STR = value.GetDescription
        End Set
    End Property

    Public Property UPFRONT_VAL As Decimal?
    Public Property UPFRONT_UNIT As String

    Private _WARN_GRACE_STR As String

    <ObsoleteAttribute("Calculated Column used only for XtraGrid sort & filter. Use property 'WARN_GRACE' instead.")>
    Public Property WARN_GRACE_STR As String
        Get
            Return _WARN_GRACE_STR
        End Get
        Protected Set(value As String)
            _WARN_GRACE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Like WARN_UPFRONT, this is an unmapped typed view over WARN_GRACE_STR.
    ''' </summary>
    <NotMapped()>
    Public Property WARN_GRACE As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(WARN_GRACE_STR)
        End Get
        Set(value As NullableBool)
            WARN_GRACE_STR = value.GetDescription
        End Set
    End Property

    Public Property SEVERITY As Decimal?
    Public Property EV_ID As Decimal?
    Public Property UPFRONT_EV_ID As Decimal?
    Public Property GRACE_EV_ID As Decimal?
    Public Property CUSTOM_FUNCTION_NAME As String
    ''' <summary>
    ''' Private backing store for WHAT, needed so the setter below can refuse changes.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT equals the OVERDUE_CORRECTIVE description, every later assignment is
            ' ignored, so that marker is kept; with any other current value, the new value
            ' replaces it.
            If mWHAT <> Global.RnD.Common.Enums.What.OVERDUE_CORRECTIVE.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    Public Overrides Function ToString() As String
        ' Text formatting is delegated to RnDConnection.GetStringFunction, so the output is
        ' defined there, not here.
        Return RnDConnection.GetStringFunction(Me)
    End Function

    '-- EF RULES
    <NotMapped>
    <IgnoreSerialization()>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own audit record, so it returns Me.
    ''' </summary>
    <NotMapped>
    <IgnoreSerialization()>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "NAVIGATION PROPERTIES"

    ''' <summary>
    ''' Overridable, so Entity Framework can supply lazy-loading proxies for the parent equipment,
    ''' the related RndvScMe and the language rows.
    ''' </summary>
    Public Overridable Property RndvEq As RndvEq
    Public Overridable Property RndvScMe As RndvScMe
    Public Overridable Property RndvEqIntLang As ICollection(Of RndvEqIntLang)

#End Region

End Class

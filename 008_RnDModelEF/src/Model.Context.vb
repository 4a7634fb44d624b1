' Holds the stored columns and related-entity links of RndvScPa as private fields, each behind a
' get/set property, with a five-part decimal entity key. Many columns are kept as text and marked
' Obsolete with protected setters. A typed property beside each of them converts that text through
' EdmFunctions on every read and writes the enum's description back on every write, so the text is
' the only state. Description, short description and value text come as MAIN/COMPUTED pairs, and
' the language-aware properties in RndvScPa.vb choose between the two copies. The class also
' carries audit state (WHAT, transition and event sequences, history flag), a lifecycle evaluation
' path that is created on first use, and Overridable navigation properties that Entity Framework
' can override for lazy loading.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data.Entity
Imports RnD.Common.Enums
Imports RnD.Model.EF.Enums

Partial Public Class RndvScPa
#Region "Fields"
    ' ReSharper disable InconsistentNaming
    Private _SC As Decimal
    ''' <summary>
    ''' Together with _SC, this field and the next three back the five composite key properties, so
    ''' these five fields identify the row and nothing else here defaults or derives them.
    ''' </summary>
    Private _PG As Decimal
    Private _PGNODE As Decimal
    Private _PA As Decimal
    Private _PANODE As Decimal
    Private _PR_VERSION As Decimal?
    ''' <summary>
    ''' The _COMPUTED and _MAIN fields for description, value text and short description each hold
    ''' two copies of one text; the wrapper properties in RndvScPa.vb read COMPUTED when a language
    ''' update delegate is set and MAIN otherwise.
    ''' </summary>
    Private _DESCRIPTION_COMPUTED As String
    Private _DESCRIPTION_MAIN As String
    ''' <summary>
    ''' Nullable numeric value; the private IHasValueF member in RndvScPa.vb reads and writes it
    ''' through VALUE_F, so both routes share this field.
    ''' </summary>
    Private _VALUE_F As Double?
    Private _VALUE_S_COMPUTED As String
    Private _VALUE_S_MAIN As String
    Private _UNIT As String
    ''' <summary>
    ''' Execution start and end are nullable offsets, so an unstarted or unfinished entry keeps
    ''' Nothing rather than a default date.
    ''' </summary>
    Private _EXEC_START_DATE As DateTimeOffset?
    Private _EXEC_END_DATE As DateTimeOffset?
    Private _EXECUTOR As Decimal?
    Private _PLANNED_EXECUTOR As Decimal?
    Private _ASSIGN_DATE As DateTimeOffset?
    Private _ASSIGNED_BY As Decimal?
    Private _FORMAT As String
    Private _TD_INFO As Decimal
    Private _TD_INFO_UNIT As String
    Private _DELAY As Decimal
    Private _MIN_NR_RESULTS As Decimal
    Private _CALC_CF As String
    Private _ALARM_ORDER As String
    ''' <summary>
    ''' These nine fields hold ValidationType values in text form; only the typed VALID_* properties
    ''' convert them to and from the enum.
    ''' </summary>
    Private _VALID_SPECSA_STR As String
    Private _VALID_SPECSB_STR As String
    Private _VALID_SPECSC_STR As String
    Private _VALID_LIMITSA_STR As String
    Private _VALID_LIMITSB_STR As String
    Private _VALID_LIMITSC_STR As String
    Private _VALID_TARGETA_STR As String
    Private _VALID_TARGETB_STR As String
    Private _VALID_TARGETC_STR As String
    Private _LOG_EXCEPTIONS As String
    Private _REANALYSIS As Decimal?
    Private _LAST_COMMENT As String
    Private _PA_CLASS As String
    Private _LC As Decimal?
    Private _LC_VERSION As Decimal?
    Private _SS As Decimal?
    Private _HASH_ME As String
    Private _PA_SHORT_DESC_COMPUTED As String
    Private _PA_SHORT_DESC_MAIN As String
    ''' <summary>
    ''' From here the _STR fields hold the text form of NullableBool, DelayUnit, CalculationMethod,
    ''' AllowModify and AccessRight values, converted by the typed properties further down.
    ''' </summary>
    Private _MANUALLY_ENTERED_STR As String
    Private _MANUALLY_ADDED_STR As String
    Private _CONFIRM_UID_STR As String
    Private _ALLOW_ANY_ME_STR As String
    Private _DELAY_UNIT_STR As String
    Private _CALC_METHOD_STR As String
    Private _LOG_HS_STR As String
    Private _ALLOW_MODIFY_STR As String
    Private _ACTIVE_STR As String
    Private _AR_STR As String
    ''' <summary>
    ''' Reached only through the private mWHAT property, whose public wrapper WHAT refuses changes
    ''' once a given state is stored.
    ''' </summary>
    Private _mWHAT As String
    Private _WHAT_DESCRIPTION As String
    ''' <summary>
    ''' Transition and event sequence numbers for auditing; plain decimals, so they read 0 until
    ''' assigned.
    ''' </summary>
    Private _TR_SEQ As Decimal
    Private _EV_SEQ As Decimal
    ''' <summary>
    ''' Single related entities and collections; the constructor in RndvScPa.vb fills the collection
    ''' fields with empty HashSets, while the single references stay Nothing until set or loaded.
    ''' </summary>
    Private _RndvScPg As RndvScPg
    ''' <summary>
    ''' Related collections start as empty sets, so callers can Add without a Nothing check unless a
    ''' setter has replaced the collection.
    ''' </summary>
    Private _RndvScMes As ICollection(Of RndvScMe)
    Private _RndvScPaSpa As RndvScPaSpa
    Private _RndvScPaSpb As RndvScPaSpb
    Private _RndvScPaSpc As RndvScPaSpc
    Private _RndvSs As RndvSs
    Private _RndvPr As RndvPr
    Private _RndvScPaAc As ICollection(Of RndvScPaAc)
    Private _RndvScPaDc As ICollection(Of RndvScPaDc)
    Private _RndvChDpPa As ICollection(Of RndvChDpPa)
    Private _RndvScPaLang As ICollection(Of RndvScPaLang)
    Private _RndvRScPa As ICollection(Of RndvRScPa)
    Private _RndvLc As RndvLc
    ' ReSharper restore InconsistentNaming
#End Region

#Region "Properties"
    ''' <summary>
    ''' First of the five key parts; the EntityKey argument gives the position in the composite key
    ''' SC, PG, PGNODE, PA, PANODE, so changing any of these values changes which row the object
    ''' stands for.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property SC As Decimal
        Get
            Return _SC
        End Get
        Set(ByVal value As Decimal)
            _SC = value
        End Set
    End Property

    ''' <summary>
    ''' Second key part.
    ''' </summary>
    <Attributes.EntityKey(2)>
    Public Property PG As Decimal
        Get
            Return _PG
        End Get
        Set(ByVal value As Decimal)
            _PG = value
        End Set
    End Property

    ''' <summary>
    ''' Third key part.
    ''' </summary>
    <Attributes.EntityKey(3)>
    Public Property PGNODE As Decimal
        Get
            Return _PGNODE
        End Get
        Set(ByVal value As Decimal)
            _PGNODE = value
        End Set
    End Property

    ''' <summary>
    ''' Fourth key part.
    ''' </summary>
    <Attributes.EntityKey(4)>
    Public Property PA As Decimal
        Get
            Return _PA
        End Get
        Set(ByVal value As Decimal)
            _PA = value
        End Set
    End Property

    ''' <summary>
    ''' Fifth key part; NodeNumber in RndvScPa.vb reads and writes this same value, so assigning
    ''' either one changes the key.
    ''' </summary>
    <Attributes.EntityKey(5)>
    Public Property PANODE As Decimal
        Get
            Return _PANODE
        End Get
        Set(ByVal value As Decimal)
            _PANODE = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable version number stored as is; nothing in this class checks it against RndvPr.
    ''' </summary>
    Public Property PR_VERSION As Decimal?
        Get
            Return _PR_VERSION
        End Get
        Set(ByVal value As Decimal?)
            _PR_VERSION = value
        End Set
    End Property

    ''' <summary>
    ''' Protected setter: outside code works through DESCRIPTION in RndvScPa.vb, which reads this
    ''' copy only while a language update delegate is set and writes it on every assignment.
    ''' </summary>
    <Obsolete()>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Written by DESCRIPTION only when no language update delegate is set, and read by it in that
    ''' same case.
    ''' </summary>
    <Obsolete()>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable number that also backs IHasValueF.VALUE_F through a private forwarding member in
    ''' RndvScPa.vb.
    ''' </summary>
    Public Property VALUE_F As Double?
        Get
            Return _VALUE_F
        End Get
        Set(ByVal value As Double?)
            _VALUE_F = value
        End Set
    End Property

    ''' <summary>
    ''' This is the only COMPUTED setter that mirrors its value elsewhere: VALUE reads
    ''' VALUE_S_COMPUTED_TEMP, not this field.
    ''' </summary>
    <Obsolete()>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _VALUE_S_COMPUTED = value
            ' Keeps the temporary copy equal to this field on every assignment; without it, VALUE
            ' would keep returning the copy taken when the object was constructed.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Written by VALUE only when no language update delegate is set, and read by VALUE in that
    ''' case.
    ''' </summary>
    <Obsolete()>
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(ByVal value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Also exposed read-only as IEntityWithUnit.Unit through a private member in RndvScPa.vb.
    ''' </summary>
    Public Property UNIT As String
        Get
            Return _UNIT
        End Get
        Set(ByVal value As String)
            _UNIT = value
        End Set
    End Property

    ''' <summary>
    ''' Implements the interface member directly, so code that sees only IEntityWithExecDates reads
    ''' and writes this same field.
    ''' </summary>
    Public Property EXEC_START_DATE As DateTimeOffset? Implements Common.Interfaces.IEntityWithExecDates.EXEC_START_DATE
        Get
            Return _EXEC_START_DATE
        End Get
        Set(ByVal value As DateTimeOffset?)
            _EXEC_START_DATE = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable like the start date; nothing here orders the two dates or checks that the end
    ''' follows the start.
    ''' </summary>
    Public Property EXEC_END_DATE As DateTimeOffset? Implements Common.Interfaces.IEntityWithExecDates.EXEC_END_DATE
        Get
            Return _EXEC_END_DATE
        End Get
        Set(ByVal value As DateTimeOffset?)
            _EXEC_END_DATE = value
        End Set
    End Property

    ''' <summary>
    ''' Executor, planned executor, assigner and assignment date are stored as given; no setter in
    ''' this class fills one from another.
    ''' </summary>
    Public Property EXECUTOR As Decimal?
        Get
            Return _EXECUTOR
        End Get
        Set(ByVal value As Decimal?)
            _EXECUTOR = value
        End Set
    End Property

    Public Property PLANNED_EXECUTOR As Decimal?
        Get
            Return _PLANNED_EXECUTOR
        End Get
        Set(ByVal value As Decimal?)
            _PLANNED_EXECUTOR = value
        End Set
    End Property

    Public Property ASSIGN_DATE As DateTimeOffset?
        Get
            Return _ASSIGN_DATE
        End Get
        Set(ByVal value As DateTimeOffset?)
            _ASSIGN_DATE = value
        End Set
    End Property

    Public Property ASSIGNED_BY As Decimal?
        Get
            Return _ASSIGNED_BY
        End Get
        Set(ByVal value As Decimal?)
            _ASSIGNED_BY = value
        End Set
    End Property

    ''' <summary>
    ''' Also returned read-only through the private IEntityWithFormat.Format member in RndvScPa.vb.
    ''' </summary>
    Public Property FORMAT As String
        Get
            Return _FORMAT
        End Get
        Set(ByVal value As String)
            _FORMAT = value
        End Set
    End Property

    ''' <summary>
    ''' Non-nullable, so it reads 0 until assigned; TD_INFO_UNIT is a separate text and is not
    ''' checked against it.
    ''' </summary>
    Public Property TD_INFO As Decimal
        Get
            Return _TD_INFO
        End Get
        Set(ByVal value As Decimal)
            _TD_INFO = value
        End Set
    End Property

    Public Property TD_INFO_UNIT As String
        Get
            Return _TD_INFO_UNIT
        End Get
        Set(ByVal value As String)
            _TD_INFO_UNIT = value
        End Set
    End Property

    ''' <summary>
    ''' Numeric delay that pairs with DELAY_UNIT; the two are stored independently.
    ''' </summary>
    Public Property DELAY As Decimal
        Get
            Return _DELAY
        End Get
        Set(ByVal value As Decimal)
            _DELAY = value
        End Set
    End Property

    ''' <summary>
    ''' Non-nullable count that reads 0 until assigned.
    ''' </summary>
    Public Property MIN_NR_RESULTS As Decimal
        Get
            Return _MIN_NR_RESULTS
        End Get
        Set(ByVal value As Decimal)
            _MIN_NR_RESULTS = value
        End Set
    End Property

    Public Property CALC_CF As String
        Get
            Return _CALC_CF
        End Get
        Set(ByVal value As String)
            _CALC_CF = value
        End Set
    End Property

    Public Property ALARM_ORDER As String
        Get
            Return _ALARM_ORDER
        End Get
        Set(ByVal value As String)
            _ALARM_ORDER = value
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_SPECSA; the protected setter leaves outside code to assign the typed
    ''' property.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_SPECSA_STR As String
        Get
            Return _VALID_SPECSA_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_SPECSA_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Each read runs EdmFunctions.ConvertValidationType on the stored text and nothing is cached;
    ''' each write stores GetDescription(value) into VALID_SPECSA_STR. For example, assigning a
    ''' ValidationType v makes the text GetDescription(v), and the next read passes that text back
    ''' through the converter.
    ''' </summary>
    Public Property VALID_SPECSA As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_SPECSA_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_SPECSA_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_SPECSB, set only through the typed property from outside.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_SPECSB_STR As String
        Get
            Return _VALID_SPECSB_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_SPECSB_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same convert-on-read and description-on-write round trip as VALID_SPECSA, over
    ''' VALID_SPECSB_STR.
    ''' </summary>
    Public Property VALID_SPECSB As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_SPECSB_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_SPECSB_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_SPECSC.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_SPECSC_STR As String
        Get
            Return _VALID_SPECSC_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_SPECSC_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same round trip over VALID_SPECSC_STR.
    ''' </summary>
    Public Property VALID_SPECSC As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_SPECSC_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_SPECSC_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_LIMITSA.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_LIMITSA_STR As String
        Get
            Return _VALID_LIMITSA_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_LIMITSA_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same ValidationType round trip over VALID_LIMITSA_STR.
    ''' </summary>
    Public Property VALID_LIMITSA As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_LIMITSA_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_LIMITSA_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_LIMITSB.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_LIMITSB_STR As String
        Get
            Return _VALID_LIMITSB_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_LIMITSB_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same round trip over VALID_LIMITSB_STR.
    ''' </summary>
    Public Property VALID_LIMITSB As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_LIMITSB_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_LIMITSB_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_LIMITSC.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_LIMITSC_STR As String
        Get
            Return _VALID_LIMITSC_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_LIMITSC_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same round trip over VALID_LIMITSC_STR.
    ''' </summary>
    Public Property VALID_LIMITSC As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_LIMITSC_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_LIMITSC_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_TARGETA.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_TARGETA_STR As String
        Get
            Return _VALID_TARGETA_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_TARGETA_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same ValidationType round trip over VALID_TARGETA_STR.
    ''' </summary>
    Public Property VALID_TARGETA As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_TARGETA_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_TARGETA_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_TARGETB.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_TARGETB_STR As String
        Get
            Return _VALID_TARGETB_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_TARGETB_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same round trip over VALID_TARGETB_STR.
    ''' </summary>
    Public Property VALID_TARGETB As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_TARGETB_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_TARGETB_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Raw text behind VALID_TARGETC.
    ''' </summary>
    <Obsolete()>
    Public Property VALID_TARGETC_STR As String
        Get
            Return _VALID_TARGETC_STR
        End Get
        Protected Set(ByVal value As String)
            _VALID_TARGETC_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same round trip over VALID_TARGETC_STR.
    ''' </summary>
    Public Property VALID_TARGETC As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_TARGETC_STR)
        End Get
        Set(ByVal value As ValidationType)
            VALID_TARGETC_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property LOG_EXCEPTIONS As String
        Get
            Return _LOG_EXCEPTIONS
        End Get
        Set(ByVal value As String)
            _LOG_EXCEPTIONS = value
        End Set
    End Property

    Public Property REANALYSIS As Decimal?
        Get
            Return _REANALYSIS
        End Get
        Set(ByVal value As Decimal?)
            _REANALYSIS = value
        End Set
    End Property

    ''' <summary>
    ''' Implements IEntityWithLastComment directly, so interface callers and direct callers share
    ''' one field.
    ''' </summary>
    Public Property LAST_COMMENT As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT
        Get
            Return _LAST_COMMENT
        End Get
        Set(ByVal value As String)
            _LAST_COMMENT = value
        End Set
    End Property

    Public Property PA_CLASS As String
        Get
            Return _PA_CLASS
        End Get
        Set(ByVal value As String)
            _PA_CLASS = value
        End Set
    End Property

    ''' <summary>
    ''' Implements IEntityWithLifecycle.LC directly; it is read together with LC_VERSION and
    ''' LifeCycleEvaluationPath through that interface.
    ''' </summary>
    Public Property LC As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC
        Get
            Return _LC
        End Get
        Set(ByVal value As Decimal?)
            _LC = value
        End Set
    End Property

    Public Property LC_VERSION As Decimal? Implements Common.Interfaces.IEntityWithLifecycle.LC_VERSION
        Get
            Return _LC_VERSION
        End Get
        Set(ByVal value As Decimal?)
            _LC_VERSION = value
        End Set
    End Property

    ''' <summary>
    ''' Implements IStatusChangingEntity.SS; the same interface also reaches ALLOW_MODIFY below.
    ''' </summary>
    Public Property SS As Decimal? Implements Common.Interfaces.IStatusChangingEntity.SS
        Get
            Return _SS
        End Get
        Set(ByVal value As Decimal?)
            _SS = value
        End Set
    End Property

    ''' <summary>
    ''' The only plain text property here marked IgnoreTrack.
    ''' </summary>
    <Attributes.IgnoreTrack>
    Public Property HASH_ME As String
        Get
            Return _HASH_ME
        End Get
        Set(ByVal value As String)
            _HASH_ME = value
        End Set
    End Property

    ''' <summary>
    ''' Returned by SHORT_DESC while a language update delegate is set; every SHORT_DESC assignment
    ''' writes it, with or without the delegate.
    ''' </summary>
    <Obsolete()>
    Public Property PA_SHORT_DESC_COMPUTED As String
        Get
            Return _PA_SHORT_DESC_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _PA_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Written and read by SHORT_DESC only when no language update delegate is set.
    ''' </summary>
    <Obsolete()>
    Public Property PA_SHORT_DESC_MAIN As String
        Get
            Return _PA_SHORT_DESC_MAIN
        End Get
        Protected Set(ByVal value As String)
            _PA_SHORT_DESC_MAIN = value
        End Set
    End Property

    <Obsolete()>
    Public Property MANUALLY_ENTERED_STR As String
        Get
            Return _MANUALLY_ENTERED_STR
        End Get
        Protected Set(ByVal value As String)
            _MANUALLY_ENTERED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts MANUALLY_ENTERED_STR with ConvertNullableBool on each read and stores the enum's
    ''' description on each write, so the text column is the only state.
    ''' </summary>
    Public Property MANUALLY_ENTERED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ENTERED_STR)
        End Get
        Set(ByVal value As NullableBool)
            MANUALLY_ENTERED_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property MANUALLY_ADDED_STR As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(ByVal value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool round trip over MANUALLY_ADDED_STR.
    ''' </summary>
    Public Property MANUALLY_ADDED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(ByVal value As NullableBool)
            MANUALLY_ADDED_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property CONFIRM_UID_STR As String
        Get
            Return _CONFIRM_UID_STR
        End Get
        Protected Set(ByVal value As String)
            _CONFIRM_UID_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool round trip over CONFIRM_UID_STR.
    ''' </summary>
    Public Property CONFIRM_UID As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(CONFIRM_UID_STR)
        End Get
        Set(ByVal value As NullableBool)
            CONFIRM_UID_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property ALLOW_ANY_ME_STR As String
        Get
            Return _ALLOW_ANY_ME_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_ANY_ME_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool round trip over ALLOW_ANY_ME_STR.
    ''' </summary>
    Public Property ALLOW_ANY_ME As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_ME_STR)
        End Get
        Set(ByVal value As NullableBool)
            ALLOW_ANY_ME_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property DELAY_UNIT_STR As String
        Get
            Return _DELAY_UNIT_STR
        End Get
        Protected Set(ByVal value As String)
            _DELAY_UNIT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts DELAY_UNIT_STR with ConvertDelayUnit on read and stores GetDescription on write;
    ''' DELAY holds the numeric part separately.
    ''' </summary>
    Public Property DELAY_UNIT As DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(ByVal value As DelayUnit)
            DELAY_UNIT_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property CALC_METHOD_STR As String
        Get
            Return _CALC_METHOD_STR
        End Get
        Protected Set(ByVal value As String)
            _CALC_METHOD_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts CALC_METHOD_STR with ConvertCalculationMethod on read and stores GetDescription on
    ''' write.
    ''' </summary>
    Public Property CALC_METHOD As CalculationMethod
        Get
            Return EdmFunctions.ConvertCalculationMethod(CALC_METHOD_STR)
        End Get
        Set(ByVal value As CalculationMethod)
            CALC_METHOD_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool round trip over LOG_HS_STR.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Implements IStatusChangingEntity.ALLOW_MODIFY, so status code that sees only the interface
    ''' reads and writes ALLOW_MODIFY_STR through this conversion.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements Common.Interfaces.IStatusChangingEntity.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Implements IDeactivatableEntity.ACTIVE over ACTIVE_STR, with the same NullableBool round
    ''' trip.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converts AR_STR with ConvertAccessRight; the private IEntityWithAccessRights.AccessRight
    ''' member in RndvScPa.vb forwards here, so both routes write AR_STR.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = Common.Enums.EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Stores the evaluation path for later use
    ''' </summary>
    ''' <remarks></remarks>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements Common.Interfaces.IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first read, so the getter never returns Nothing even though the
            ' constructor resets the field; every later read returns the same list, and items
            ' callers append stay there.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    ''' <summary>
    ''' Starts as Nothing; only the getter above creates the list.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?)

    ''' <summary>
    ''' Private wrapper over _mWHAT; the WHAT setter compares and assigns through it.
    ''' </summary>
    Private Property mWHAT As String
        Get
            Return _mWHAT
        End Get
        Set(ByVal value As String)
            _mWHAT = value
        End Set
    End Property

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' Once mWHAT holds the description of What.OnNotStarted, every later assignment is
            ' ignored and that value stays; any other stored value is simply overwritten.
            If mWHAT <> Common.Enums.EnumExtensions.GetDescription(Common.Enums.What.OnNotStarted) Then mWHAT = value
        End Set
    End Property

    ''' <summary>
    ''' Free-text companion to WHAT with no guard, so it can change after WHAT has become fixed.
    ''' </summary>
    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION
        Get
            Return _WHAT_DESCRIPTION
        End Get
        Set(ByVal value As String)
            _WHAT_DESCRIPTION = value
        End Set
    End Property

    ''' <summary>
    ''' Contains the sequence in LC of the actually applied state.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
        Get
            Return _TR_SEQ
        End Get
        Set(ByVal value As Decimal)
            _TR_SEQ = value
        End Set
    End Property

    ''' <summary>
    ''' Event sequence for IAuditable, stored as given.
    ''' </summary>
    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ
        Get
            Return _EV_SEQ
        End Get
        Set(ByVal value As Decimal)
            _EV_SEQ = value
        End Set
    End Property

    ''' <summary>
    ''' History stays on by default for every new instance until a caller sets this to False.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' The entity is its own auditable object, so history code reaches these audit fields through
    ''' this property.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property
#End Region

#Region "Navigation properties"
    ''' <summary>
    ''' Overridable navigation properties let Entity Framework proxies override them for lazy
    ''' loading, so they may load on first access.
    ''' </summary>
    Public Overridable Property RndvScPg() As RndvScPg
        Get
            Return _RndvScPg
        End Get
        Set(ByVal value As RndvScPg)
            _RndvScPg = value
        End Set
    End Property

    ''' <summary>
    ''' Collection of related RndvScMe rows, empty on construction.
    ''' </summary>
    Public Overridable Property RndvScMes() As ICollection(Of RndvScMe)
        Get
            Return _RndvScMes
        End Get
        Set(ByVal value As ICollection(Of RndvScMe))
            _RndvScMes = value
        End Set
    End Property

    Public Overridable Property RndvScPaSpa() As RndvScPaSpa
        Get
            Return _RndvScPaSpa
        End Get
        Set(ByVal value As RndvScPaSpa)
            _RndvScPaSpa = value
        End Set
    End Property

    Public Overridable Property RndvScPaSpb() As RndvScPaSpb
        Get
            Return _RndvScPaSpb
        End Get
        Set(ByVal value As RndvScPaSpb)
            _RndvScPaSpb = value
        End Set
    End Property

    Public Overridable Property RndvScPaSpc() As RndvScPaSpc
        Get
            Return _RndvScPaSpc
        End Get
        Set(ByVal value As RndvScPaSpc)
            _RndvScPaSpc = value
        End Set
    End Property

    Public Overridable Property RndvSs() As RndvSs
        Get
            Return _RndvSs
        End Get
        Set(ByVal value As RndvSs)
            _RndvSs = value
        End Set
    End Property

    ''' <summary>
    ''' Parent RndvPr, also returned as the language parent view in RndvScPa.vb.
    ''' </summary>
    <Attributes.ConfigurationalObject()>
    Public Overridable Property RndvPr() As RndvPr
        Get
            Return _RndvPr
        End Get
        Set(ByVal value As RndvPr)
            _RndvPr = value
        End Set
    End Property

    ''' <summary>
    ''' Source of the AccessRights list built in RndvScPa.vb.
    ''' </summary>
    <Attributes.AccessRightObject()>
    Public Overridable Property RndvScPaAc() As ICollection(Of RndvScPaAc)
        Get
            Return _RndvScPaAc
        End Get
        Set(ByVal value As ICollection(Of RndvScPaAc))
            _RndvScPaAc = value
        End Set
    End Property

    Public Overridable Property RndvScPaDc() As ICollection(Of RndvScPaDc)
        Get
            Return _RndvScPaDc
        End Get
        Set(ByVal value As ICollection(Of RndvScPaDc))
            _RndvScPaDc = value
        End Set
    End Property

    Public Overridable Property RndvChDpPa() As ICollection(Of RndvChDpPa)
        Get
            Return _RndvChDpPa
        End Get
        Set(ByVal value As ICollection(Of RndvChDpPa))
            _RndvChDpPa = value
        End Set
    End Property

    ''' <summary>
    ''' Per-language rows used by LanguageView and AttachLanguageEntity in RndvScPa.vb.
    ''' </summary>
    Public Overridable Property RndvScPaLang() As ICollection(Of RndvScPaLang)
        Get
            Return _RndvScPaLang
        End Get
        Set(ByVal value As ICollection(Of RndvScPaLang))
            _RndvScPaLang = value
        End Set
    End Property

    Public Overridable Property RndvRScPa() As ICollection(Of RndvRScPa)
        Get
            Return _RndvRScPa
        End Get
        Set(ByVal value As ICollection(Of RndvRScPa))
            _RndvRScPa = value
        End Set
    End Property

    ''' <summary>
    ''' Related RndvLc reference, Nothing until set or loaded.
    ''' </summary>
    Public Overridable Property RndvLc() As RndvLc
        Get
            Return _RndvLc
        End Get
        Set(ByVal value As RndvLc)
            _RndvLc = value
        End Set
    End Property
#End Region

End Class

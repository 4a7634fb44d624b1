' Models a record keyed by five decimal parts plus REANALYSIS. Its DESCRIPTION and VALUE_S text
' can be localized, and its flag and choice columns are stored as strings but exposed as enums.
' When a language-instance delegate has been assigned, setting a localizable property hands the
' value to that delegate and reads come from a computed copy; without a delegate, the value goes
' straight into the matching main column. Language rows live in the RndvRScPaLang collection and
' are added one at a time through AttachLanguageEntity. RndvScPa acts as the parent, and its
' language properties are paired with this entity's through a mapping cached per type name.
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis
Imports System.Reflection
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

Public Class RndvRScPa
    Inherits BaseEntity
    Implements IEventRules, IHasLanguageEntity, IHasParentLanguageEntity, IEntityWithLifecycle, IEntityWithExecDates, IDeactivatableEntity, IEntityWithLastComment

    ''' <summary>
    ''' Starts with an empty HashSet so AttachLanguageEntity and LanguageView can be used on a new
    ''' instance without a null check.
    ''' </summary>
    Public Sub New()
        RndvRScPaLang = New HashSet(Of RndvRScPaLang)()
    End Sub

    ''' <summary>
    ''' Returns the RndvScPa navigation property as the parent language view; it is Nothing until
    ''' that reference is set.
    ''' </summary>
    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvScPa
        End Get
    End Property

    'This Dictionary defines which properties of Parent Entity are used for the property of the current entity
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' The dictionary argument is built on every call, before the cache is consulted, and
            ' the cache key is the runtime type name, so a derived type gets an entry of its own.
            ' It pairs DESCRIPTION of RndvRScPaLang with DESCRIPTION of RndvScPaLang; VALUE_S has
            ' no pairing here.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                               New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From {
                               {GetType(RndvRScPaLang).GetProperty(NameOf(DESCRIPTION)),
                                GetType(RndvScPaLang).GetProperty(NameOf(RndvScPaLang.DESCRIPTION))}
                               }
                                            )
        End Get
    End Property

    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            ' The delegate decides the source: with it, reads come from the computed copy written
            ' by the setter; without it, from the stored main column.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is normalized, so "" or "   " is stored as Nothing rather than as
            ' whitespace.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single looks up the PropertyInfo by name in the metadata registered under the
                ' literal key "RndvRScPa"; it throws if that list has no DESCRIPTION entry or more
                ' than one.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRScPa").Single(Function(x As PropertyInfo) x.Name = NameOf(RndvRScPa.DESCRIPTION)), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Written in both branches so that a read right after a set returns the normalized
            ' value, whichever path stored it.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' The initializer runs before the constructor body, when _VALUE_S_COMPUTED is still Nothing,
    ''' so this starts as Nothing; afterwards it follows every write to VALUE_S_COMPUTED and every
    ''' set of VALUE_S.
    ''' </summary>
    Private Property VALUE_S_COMPUTED_TEMP As String = VALUE_S_COMPUTED

    ''' <summary>
    ''' Left as Nothing until LifeCycleEvaluationPath is first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    <IgnoreTrack>
    Public Property VALUE_S As String
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Reads the TEMP copy rather than VALUE_S_COMPUTED, so a value set through the
                ' delegate path is visible at once even though this setter never touches
                ' VALUE_S_COMPUTED itself.
                Return VALUE_S_COMPUTED_TEMP
            Else
                Return VALUE_S_MAIN
            End If
        End Get
        Set(value As String)
            ' Same normalization as DESCRIPTION: whitespace-only text becomes Nothing before
            ' either branch sees it.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRScPa").Single(Function(x As PropertyInfo) x.Name = NameOf(RndvRScPa.VALUE_S)), value, Me)
            Else
                VALUE_S_MAIN = value
            End If
            ' Only the TEMP copy is refreshed here; _VALUE_S_COMPUTED keeps whatever was last
            ' assigned through its own setter.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from serialization; whether it is Nothing is the switch that the DESCRIPTION and
    ''' VALUE_S accessors test.
    ''' </summary>
    <IgnoreSerialization()>
    Private Property AddLanguageInstanceDelegate() As Common.Interfaces.AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Builds a new list on each read, so adding to or removing from the returned list leaves
    ''' RndvRScPaLang unchanged; AttachLanguageEntity is the way to add rows.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvRScPaLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored silently; any type other than RndvRScPaLang makes CType throw
        ' InvalidCastException.
        If aLangEntity Is Nothing Then Return
        ' While the collection is still the HashSet from the constructor, adding an item equal to
        ' one already present has no effect.
        RndvRScPaLang.Add(CType(aLangEntity, RndvRScPaLang))
    End Sub

    ''' <summary>
    ''' Key parts are ordered 1 to 5 here and REANALYSIS carries order 45, so the full key has six
    ''' decimal parts.
    ''' </summary>
    <EntityKey(1)>
    Property SC As Decimal

    <EntityKey(2)>
    Property PG As Decimal

    <EntityKey(3)>
    Property PGNODE As Decimal

    <EntityKey(4)>
    Property PA As Decimal

    <EntityKey(5)>
    Property PANODE As Decimal
    Public Property PR_VERSION As Nullable(Of Decimal)

    ''' <summary>
    ''' Backing field for the computed DESCRIPTION; because the property setter is Protected, only
    ''' this class and derived classes write it.
    ''' </summary>
    Private _DESCRIPTION_COMPUTED As String
    ''' <summary>
    ''' Marked Obsolete, so direct reads from other code draw a compiler warning; DESCRIPTION is the
    ''' accessor that chooses between this and DESCRIPTION_MAIN.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property VALUE_F As Nullable(Of Double)

    Private _VALUE_S_COMPUTED As String
    <Obsolete>
    Public Property VALUE_S_COMPUTED As String
        Get
            Return _VALUE_S_COMPUTED
        End Get
        Protected Set(value As String)
            _VALUE_S_COMPUTED = value
            ' Keeps the TEMP copy in step, so whenever this is assigned, VALUE_S with a delegate
            ' present returns the same text.
            VALUE_S_COMPUTED_TEMP = value
        End Set
    End Property

    Private _VALUE_S_MAIN As String
    <Obsolete>
    Public Property VALUE_S_MAIN As String
        Get
            Return _VALUE_S_MAIN
        End Get
        Protected Set(value As String)
            _VALUE_S_MAIN = value
        End Set
    End Property

    Public Property UNIT As String

    ''' <summary>
    ''' EXEC_START_DATE and EXEC_END_DATE satisfy the execution-dates interface; nothing in this
    ''' class checks their order or that either is set.
    ''' </summary>
    Property EXEC_START_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_START_DATE
    Property EXEC_END_DATE As Nullable(Of DateTimeOffset) Implements IEntityWithExecDates.EXEC_END_DATE
    Public Property EXECUTOR As Nullable(Of Decimal)
    Public Property PLANNED_EXECUTOR As Nullable(Of Decimal)
    Public Property ASSIGN_DATE As Nullable(Of DateTimeOffset)
    Public Property ASSIGNED_BY As Nullable(Of Decimal)
    Public Property FORMAT As String
    Public Property TD_INFO As Decimal
    Public Property TD_INFO_UNIT As String
    Public Property DELAY As Decimal
    Public Property MIN_NR_RESULTS As Decimal
    Public Property CALC_CF As String
    Public Property ALARM_ORDER As String

    Private _VALID_SPECSA_STR As String
    <Obsolete>
    Public Property VALID_SPECSA_STR As String
        Get
            Return _VALID_SPECSA_STR
        End Get
        Protected Set(value As String)
            _VALID_SPECSA_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Typed view over VALID_SPECSA_STR: reads convert the stored text through
    ''' EdmFunctions.ConvertValidationType, and writes store the enum's description text, so the
    ''' string column holds that description rather than a numeric value. The other VALID_
    ''' properties below follow the same pattern.
    ''' </summary>
    Property VALID_SPECSA As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_SPECSA_STR)
        End Get
        Set(value As ValidationType)
            VALID_SPECSA_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_SPECSB_STR As String
    <Obsolete>
    Public Property VALID_SPECSB_STR As String
        Get
            Return _VALID_SPECSB_STR
        End Get
        Protected Set(value As String)
            _VALID_SPECSB_STR = value
        End Set
    End Property
    Property VALID_SPECSB As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_SPECSB_STR)
        End Get
        Set(value As ValidationType)
            VALID_SPECSB_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_SPECSC_STR As String
    <Obsolete>
    Public Property VALID_SPECSC_STR As String
        Get
            Return _VALID_SPECSC_STR
        End Get
        Protected Set(value As String)
            _VALID_SPECSC_STR = value
        End Set
    End Property
    Property VALID_SPECSC As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_SPECSC_STR)
        End Get
        Set(value As ValidationType)
            VALID_SPECSC_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_LIMITSA_STR As String
    <Obsolete>
    Public Property VALID_LIMITSA_STR As String
        Get
            Return _VALID_LIMITSA_STR
        End Get
        Protected Set(value As String)
            _VALID_LIMITSA_STR = value
        End Set
    End Property
    Property VALID_LIMITSA As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_LIMITSA_STR)
        End Get
        Set(value As ValidationType)
            VALID_LIMITSA_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_LIMITSB_STR As String
    <Obsolete>
    Public Property VALID_LIMITSB_STR As String
        Get
            Return _VALID_LIMITSB_STR
        End Get
        Protected Set(value As String)
            _VALID_LIMITSB_STR = value
        End Set
    End Property
    Property VALID_LIMITSB As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_LIMITSB_STR)
        End Get
        Set(value As ValidationType)
            VALID_LIMITSB_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_LIMITSC_STR As String
    <Obsolete>
    Public Property VALID_LIMITSC_STR As String
        Get
            Return _VALID_LIMITSC_STR
        End Get
        Protected Set(value As String)
            _VALID_LIMITSC_STR = value
        End Set
    End Property
    Property VALID_LIMITSC As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_LIMITSC_STR)
        End Get
        Set(value As ValidationType)
            VALID_LIMITSC_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_TARGETA_STR As String
    <Obsolete>
    Public Property VALID_TARGETA_STR As String
        Get
            Return _VALID_TARGETA_STR
        End Get
        Protected Set(value As String)
            _VALID_TARGETA_STR = value
        End Set
    End Property
    Property VALID_TARGETA As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_TARGETA_STR)
        End Get
        Set(value As ValidationType)
            VALID_TARGETA_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_TARGETB_STR As String
    <Obsolete>
    Public Property VALID_TARGETB_STR As String
        Get
            Return _VALID_TARGETB_STR
        End Get
        Protected Set(value As String)
            _VALID_TARGETB_STR = value
        End Set
    End Property
    Property VALID_TARGETB As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_TARGETB_STR)
        End Get
        Set(value As ValidationType)
            VALID_TARGETB_STR = value.GetDescription
        End Set
    End Property

    Private _VALID_TARGETC_STR As String
    <Obsolete>
    Public Property VALID_TARGETC_STR As String
        Get
            Return _VALID_TARGETC_STR
        End Get
        Protected Set(value As String)
            _VALID_TARGETC_STR = value
        End Set
    End Property
    Property VALID_TARGETC As ValidationType
        Get
            Return EdmFunctions.ConvertValidationType(VALID_TARGETC_STR)
        End Get
        Set(value As ValidationType)
            VALID_TARGETC_STR = value.GetDescription
        End Set
    End Property
    Public Property LOG_EXCEPTIONS As String

    <EntityKey(45)>
    Public Property REANALYSIS As Decimal

    Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT
    Property PA_CLASS As String
    ''' <summary>
    ''' LC, LC_VERSION and SS, together with ALLOW_MODIFY and LifeCycleEvaluationPath, make up this
    ''' entity's lifecycle interface members.
    ''' </summary>
    Property LC As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC
    Property LC_VERSION As Nullable(Of Decimal) Implements IEntityWithLifecycle.LC_VERSION
    Property SS As Nullable(Of Decimal) Implements IEntityWithLifecycle.SS

    Private _MANUALLY_ENTERED_STR As String
    <Obsolete>
    Public Property MANUALLY_ENTERED_STR As String
        Get
            Return _MANUALLY_ENTERED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ENTERED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Same string-backed pattern for a NullableBool: ConvertNullableBool maps the stored text
    ''' back, and setting stores the value's description. MANUALLY_ADDED, CONFIRM_UID, ALLOW_ANY_ME,
    ''' LOG_HS and ACTIVE work the same way.
    ''' </summary>
    Property MANUALLY_ENTERED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ENTERED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ENTERED_STR = value.GetDescription
        End Set
    End Property

    Private _MANUALLY_ADDED_STR As String
    <Obsolete>
    Public Property MANUALLY_ADDED_STR As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property
    Property MANUALLY_ADDED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED_STR = value.GetDescription
        End Set
    End Property

    Private _CONFIRM_UID_STR As String
    <Obsolete>
    Public Property CONFIRM_UID_STR As String
        Get
            Return _CONFIRM_UID_STR
        End Get
        Protected Set(value As String)
            _CONFIRM_UID_STR = value
        End Set
    End Property
    Property CONFIRM_UID As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(CONFIRM_UID_STR)
        End Get
        Set(value As NullableBool)
            CONFIRM_UID_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_ANY_ME_STR As String
    <Obsolete>
    Public Property ALLOW_ANY_ME_STR As String
        Get
            Return _ALLOW_ANY_ME_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_ME_STR = value
        End Set
    End Property
    Property ALLOW_ANY_ME As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_ME_STR)
        End Get
        Set(value As NullableBool)
            ALLOW_ANY_ME_STR = value.GetDescription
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
    ''' Stored as the description text of the DelayUnit value; the numeric DELAY amount is a
    ''' separate column.
    ''' </summary>
    Property DELAY_UNIT As DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription
        End Set
    End Property

    Private _CALC_METHOD_STR As String
    <Obsolete>
    Public Property CALC_METHOD_STR As String
        Get
            Return _CALC_METHOD_STR
        End Get
        Protected Set(value As String)
            _CALC_METHOD_STR = value
        End Set
    End Property
    ''' <summary>
    ''' ConvertCalculationMethod turns the stored text back into the enum; setting writes the enum's
    ''' description.
    ''' </summary>
    Property CALC_METHOD As CalculationMethod
        Get
            Return EdmFunctions.ConvertCalculationMethod(CALC_METHOD_STR)
        End Get
        Set(value As CalculationMethod)
            CALC_METHOD_STR = value.GetDescription
        End Set
    End Property

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Public because it implements the lifecycle interface's ALLOW_MODIFY; the text passes through
    ''' ConvertAllowModify in the same way as the other string-backed enums.
    ''' </summary>
    Public Property ALLOW_MODIFY As Common.Enums.AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As Common.Enums.AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Implements the deactivation flag through the same NullableBool conversion over ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first read and then reused, so items that callers add persist on this
            ' instance; the getter never returns Nothing.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)()
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Language rows for this entity; the constructor sets it to an empty HashSet, and LanguageView
    ''' and AttachLanguageEntity both work on it.
    ''' </summary>
    Public Overridable Property RndvRScPaLang As ICollection(Of RndvRScPaLang)
    Public Overridable Property RndvScPa As RndvScPa
    ''' <summary>
    ''' The text form comes from RnDConnection.GetStringFunction, which receives this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Maps one parameter definition row to a typed entity whose text columns (the *_STR properties)
' are exposed as enum or flag properties: getters parse the stored text through EdmFunctions
' converters, and setters store the enum's GetDescription text. SHORT_DESC, DESCRIPTION and VALUE
' are localizable. When UpdateLanguageInstanceDelegate is set, writes go to the delegate and reads
' come from the *_COMPUTED fields; without it, reads and writes use the *_MAIN fields. Several
' members are aliases over one store: PR and ID share _PR, PR_VERSION wraps VERSION, and DEF_VAL
' wraps VALUE. The constructor gives every collection navigation property an empty set, so related
' rows can be added to a new instance. The delegate must be assigned before localizable text is
' written, or the text lands in the main columns instead.
Imports LorriVio.Logger
Imports RnD.Common
Imports RnD.Common.Data
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Core
Imports RnD.Model.EF.Enums

''' <summary>
''' ACTIVE : Y/N/null
 ''' DEF_AU_LEVEL
 ''' SETC_SPECS                                      CLOBNX  
 ''' INHERIT_AU                                      01n3  Y=True ; N=False
 ''' CONFIRM_UID                                     01n3 Y=True ; N=False 
''' </summary>
<Attributes.ObjectType(Global.RnD.Common.Enums.ObjectType.ParameterDefinition, 38)>
<HistoryTable(GetType(RndvPrHs))>
<HistoryDetails(GetType(RndvPrHsDetails))>
Public Class RndvPr
    Inherits BaseEntity
    Implements IEntityWithAccessRights,
               IHasLocalizableValue,
               IHasDescriptions,
               IEntityWithLifecycle,
               IAuditable,
               IHasAuditableEntity,
               IEntityWithAttributes,
               IConfigurationalEntityWithVersioning,
               IDeactivatableEntity,
               ITransferableEntityWithVersioning,
               IHasSequence,
               IEntityWithEffectiveDates,
               IConfEntityWithNumericId,
               IStatusChangingEntity,
               IStatusChangingConfigurationEntity,
               IAssignableToWorkspace,
               IEntityWithLastComment

    ''' <summary>
    ''' Gives each collection navigation property an empty HashSet so callers can Add to a new
    ''' entity without null checks; the single references RndvSs and RndvLc are left Nothing.
    ''' </summary>
    Public Sub New()
        Me.RndvPpPr = New HashSet(Of RndvPpPr)
        Me.RndvPrMt = New HashSet(Of RndvPrMt)
        Me.RndvScPa = New HashSet(Of RndvScPa)
        Me.RndvPrAc = New HashSet(Of RndvPrAc)
        Me.RndvPrCy = New HashSet(Of RndvPrCy)
        Me.RndvPpPrAu = New HashSet(Of RndvPpPrAu)
        Me.RndvPrAu = New HashSet(Of RndvPrAu)
        ' RndvPpPr1 is a second, separate collection of RndvPpPr rows, distinct from RndvPpPr
        ' above.
        RndvPpPr1 = New HashSet(Of RndvPpPr)
        Me.RndvPrLang = New HashSet(Of RndvPrLang)
        Me.RndvIpIePs = New HashSet(Of RndvIpIePs)
        Me.RndvEnIiPs = New HashSet(Of RndvEnIiPs)
    End Sub

#Region "IEntityWithAccessRights"
    ''' <summary>
    ''' Private interface implementation that forwards to AR, so reads go through ConvertAccessRight
    ''' on AR_STR and writes store the enum's description text in AR_STR.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list on each call by casting every RndvPrAc row; adding to the returned
            ' list does not change RndvPrAc, and Cast throws InvalidCastException when a row does
            ' not implement IAccessRightEntity.
            Return RndvPrAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property
#End Region

#Region "IHasLocalizableValue"
    ''' <summary>
    ''' The setter fills SHORT_DESC_COMPUTED in both branches, so with a delegate present the last
    ''' assigned text is read back even though SHORT_DESC_MAIN was not written.
    ''' </summary>
    Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            End If
            Return SHORT_DESC_MAIN
        End Get
        Set(value As String)
            ' Whitespace-only or empty input becomes Nothing, so for example "  " is passed on as
            ' Nothing to the delegate and to the stored fields.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single finds the metadata entry named "SHORT_DESC" under "RndvPr" and throws if
                ' there is none or more than one. The delegate receives that entry, the normalized
                ' value and this entity.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPr").Single(Function(x) x.Name = "SHORT_DESC"),
                                                      value, Me)
            Else
                SHORT_DESC_MAIN = value
            End If
            ' Updated in both branches so the getter's delegate path returns the value just
            ' assigned.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Follows the same delegate and main-field routing as SHORT_DESC, using the DESCRIPTION
    ''' metadata entry and the DESCRIPTION_* fields.
    ''' </summary>
    Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            End If
            Return DESCRIPTION_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPr").Single(Function(x) x.Name = "DESCRIPTION"),
                                                      value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ' The DEF_VAL column under its own name; VALUE reads and writes it.
    Public Property DEF_VAL As String
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    ''' <summary>
    ''' VALUE is the interface name for the DEF_VAL_* fields. For example, VALUE = " " with no
    ''' delegate sets DEF_VAL_MAIN and DEF_VAL_COMPUTED to Nothing, and DEF_VAL then reads Nothing.
    ''' </summary>
    <IgnoreTrack>
    Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DEF_VAL_COMPUTED
            End If
            Return DEF_VAL_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata lookup uses the column name "DEF_VAL", not "VALUE"; if either name
                ' changes without the other, Single throws on every write while a delegate is set.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPr").Single(Function(x) x.Name = "DEF_VAL"),
                                                      value, Me)
            Else
                DEF_VAL_MAIN = value
            End If
            DEF_VAL_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Exposes FORMAT read-only through the format interface; writes must go through FORMAT itself.
    ''' </summary>
    Private ReadOnly Property EntityFormat As String Implements IEntityWithFormat.Format
        Get
            Return FORMAT
        End Get
    End Property

#Region "ILanguageEntity"
    ''' <summary>
    ''' Backing field for UpdateLanguageInstanceDelegate; nothing else reads it.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' Kept out of serialization, so a deserialized instance starts with no delegate, and its
    ''' localizable properties read and write the *_MAIN fields until one is assigned.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a fresh list cast from RndvPrLang on each read, so changes to the returned list are
    ''' not reflected in RndvPrLang.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvPrLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property
    ''' <summary>
    ''' Nothing is ignored. Any other object must be a RndvPrLang, or DirectCast throws
    ''' InvalidCastException before the collection is touched.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity)
        If aLangEntity IsNot Nothing Then
            Me.RndvPrLang.Add(DirectCast(aLangEntity, RndvPrLang))
        End If
    End Sub
    ''' <summary>
    ''' The interface path and the Friend method share one implementation, so both apply the same
    ''' null check and cast.
    ''' </summary>
    Private Sub IHasLanguageEntity_AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        AttachLanguageEntity(aLangEntity)
    End Sub
#End Region '"ILanguageEntity"

#End Region

#Region "IEntityWithProductVersioning"
    ''' <summary>
    ''' Shared store for PR and ID; assigning either changes both, so ID = 5 makes PR read 5.
    ''' </summary>
    Private _PR As Decimal
    Public Property PR As Decimal
        Get
            Return _PR
        End Get
        Set(value As Decimal)
            _PR = value
        End Set
    End Property

    ''' <summary>
    ''' The key attribute is placed on ID, but because ID reads and writes _PR, the key value is
    ''' always the same number as PR.
    ''' </summary>
    <EntityKey(1)>
    Property ID As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _PR
        End Get
        Set(ByVal Value As Decimal)
            _PR = Value
        End Set
    End Property

    ' The PR_VERSION column; VERSION is the same value under the versioning interface name.
    Public Property PR_VERSION As Decimal
        Get
            ' PR_VERSION holds no value of its own; it reads and writes VERSION.
            Return VERSION
        End Get
        Set(value As Decimal)
            VERSION = value
        End Set
    End Property
    ''' <summary>
    ''' Auto-property that stores the version number exposed under both PR_VERSION and the
    ''' versioning interface.
    ''' </summary>
    Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION

    ''' <summary>
    ''' Both effective dates are nullable, so either bound can be left unset.
    ''' </summary>
    Property EFFECTIVE_FROM As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

    Property EFFECTIVE_TILL As Nullable(Of DateTimeOffset) Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

#Region "IConfigurationalEntityWithVersioning"

    ''' <summary>
    ''' Holds the text last assigned through DESCRIPTION, whichever branch the setter took.
    ''' </summary>
    Private _DESCRIPTION_COMPUTED As String

    ''' <summary>
    ''' DESCRIPTION
    ''' </summary>
    ''' <value>Localizale Description Text for Parameter Profile, default Textpool 105
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Written by DESCRIPTION only when no language delegate is set.
    ''' </summary>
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

    ''' <summary>
    ''' UNIT
    ''' </summary>
    ''' <value>Unit string
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Specification (e.g. mg) header section
    ''' </remarks>
    <Filterable> Property UNIT As String
    ''' <summary>
    ''' UNIT and FORMAT carry the Filterable attribute; FORMAT is also what the format interface
    ''' returns.
    ''' </summary>
    <Filterable> Property FORMAT As String
    Property TD_INFO As Decimal
    Property TD_INFO_UNIT As String
    Property DEF_AU_LEVEL As String

    ''' <summary>
    ''' Holds the text last assigned through VALUE or DEF_VAL, in both setter branches.
    ''' </summary>
    Private _DEF_VAL_COMPUTED As String

    <Obsolete>
    Public Property DEF_VAL_COMPUTED As String
        Get
            Return _DEF_VAL_COMPUTED
        End Get
        Protected Set(value As String)
            _DEF_VAL_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Written by VALUE only when no language delegate is set; read back by VALUE when the delegate
    ''' is Nothing.
    ''' </summary>
    Private _DEF_VAL_MAIN As String

    <Obsolete>
    Public Property DEF_VAL_MAIN As String
        Get
            Return _DEF_VAL_MAIN
        End Get
        Protected Set(value As String)
            _DEF_VAL_MAIN = value
        End Set
    End Property

    Property DELAY As Decimal

    ''' <summary>
    ''' MIN_NR_RESULTS
    ''' </summary>
    ''' <value>Parameter profile minimum number of results.
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    Property MIN_NR_RESULTS As Decimal

    ''' <summary>
    ''' CALC_CF
    ''' </summary>
    ''' <value>Calculation Condition Field.
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    Property CALC_CF As String
    Property ALARM_ORDER As String
    Property SETA_SPECS As String
    Property SETA_LIMITS As String
    Property SETA_TARGET As String
    Property SETB_SPECS As String
    Property SETB_LIMITS As String
    Property SETB_TARGET As String
    Property SETC_SPECS As String
    Property SETC_LIMITS As String
    Property SETC_TARGET As String

    ''' <summary>
    ''' Raw column text behind IS_TEMPLATE; the typed property parses it on every read.
    ''' </summary>
    Private _IS_TEMPLATE_STR As String

    <Obsolete>
    Public Property IS_TEMPLATE_STR As String
        Get
            Return _IS_TEMPLATE_STR
        End Get
        Protected Set(value As String)
            _IS_TEMPLATE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text: the setter writes value.GetDescription(), and the getter parses it back with
    ''' ConvertNullableBool. A value survives the round trip only if the converter accepts the
    ''' description text it produced.
    ''' </summary>
    Property IS_TEMPLATE As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(IS_TEMPLATE_STR)
        End Get
        Set(value As NullableBool)
            IS_TEMPLATE_STR = value.GetDescription()
        End Set
    End Property
    Property LOG_EXCEPTIONS As String

    ''' <summary>
    ''' SC_LC
    ''' </summary>
    ''' <value>Last Change
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    Property SC_LC As Decimal?

    ''' <summary>
    ''' SC_LC_VERSION
    ''' </summary>
    ''' <value>Last Change
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    Property SC_LC_VERSION As Decimal?

    ''' <summary>
    ''' Raw column text behind INHERIT_AU, converted on every read.
    ''' </summary>
    Private _INHERIT_AU_STR As String

    ''' <summary>
    ''' INHERIT_AU
    ''' </summary>
    ''' <value>Flag to set to following through the element of a profile
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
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
    ''' ThreeState view of INHERIT_AU_STR for IEntityWithAttributes; setting it replaces the stored
    ''' text with the enum's description.
    ''' </summary>
    Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(value As ThreeState)
            INHERIT_AU_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' LAST_COMMENT
    ''' </summary>
    ''' <value>Change Comment
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

#End Region

    Property PR_CLASS As String

    ''' <summary>
    ''' LC
    ''' </summary>
    ''' <value>Life Cycle
    ''' </value>
    ''' <returns>Parameter Profile Life Cycle
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    Property LC As Decimal? Implements IEntityWithLifecycle.LC

    ''' <summary>
    ''' LC_VERSION
    ''' </summary>
    ''' <value>Life Cycle Version
    ''' </value>
    ''' <returns>Parameter Profile Life Cycle Version
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Property SS As Decimal? Implements IStatusChangingConfigurationEntity.SS

    Private _SHORT_DESC_COMPUTED As String

    ''' <summary>
    ''' SHORT_DESC
    ''' </summary>
    ''' <value>Localizale Short Description Text for Parameter Profile, default Textpool 104
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    <Obsolete>
    Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String

    <Obsolete>
    Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Raw column text behind CONFIRM_UID.
    ''' </summary>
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

    ''' <summary>
    ''' CONFIRM_UID
    ''' </summary>
    ''' <value>A user is able to confirm a result.
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    Property CONFIRM_UID As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(CONFIRM_UID_STR)
        End Get
        Set(value As NullableBool)
            CONFIRM_UID_STR = value.GetDescription()
        End Set
    End Property

    Private _DEF_VAL_TP_STR As String

    ''' <summary>
    ''' DEF_VAL_TP
    ''' </summary>
    ''' <value>Default value type
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    <Obsolete>
    Public Property DEF_VAL_TP_STR As String
        Get
            Return _DEF_VAL_TP_STR
        End Get
        Protected Set(value As String)
            _DEF_VAL_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Parses DEF_VAL_TP_STR into a DefaultValueType on each read; the setter stores the enum's
    ''' description text.
    ''' </summary>
    Property DEF_VAL_TP As DefaultValueType
        Get
            Return EdmFunctions.ConvertDefaultValueType(DEF_VAL_TP_STR)
        End Get
        Set(value As DefaultValueType)
            DEF_VAL_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_ANY_MT_STR As String

    ''' <summary>
    ''' ALLOW_ANY_MT
    ''' </summary>
    ''' <value>Flag to allow any material types 
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties . not supported anymore
    ''' </remarks>
    <Obsolete>
    Public Property ALLOW_ANY_MT_STR As String
        Get
            Return _ALLOW_ANY_MT_STR
        End Get
        Protected Set(value As String)
            _ALLOW_ANY_MT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' NullableBool view over ALLOW_ANY_MT_STR, using the same converter pair as the other flags.
    ''' </summary>
    Property ALLOW_ANY_MT As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_MT_STR)
        End Get
        Set(value As NullableBool)
            ALLOW_ANY_MT_STR = value.GetDescription()
        End Set
    End Property

    Private _DELAY_UNIT_STR As String

    ''' <summary>
    ''' DELAY_UNIT
    ''' </summary>
    ''' <value>Calculation Delay Unit.
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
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
    ''' DelayUnit is parsed from DELAY_UNIT_STR by ConvertDelayUnit; DELAY holds the numeric amount
    ''' separately.
    ''' </summary>
    Property DELAY_UNIT As DelayUnit
        Get
            Return EdmFunctions.ConvertDelayUnit(DELAY_UNIT_STR)
        End Get
        Set(value As DelayUnit)
            DELAY_UNIT_STR = value.GetDescription()
        End Set
    End Property

    Private _CALC_METHOD_STR As String

    ''' <summary>
    ''' CALC_METHOD
    ''' </summary>
    ''' <value>Calculation Method.
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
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
    ''' CalculationMethod is parsed from CALC_METHOD_STR on each read, and the setter stores its
    ''' description text.
    ''' </summary>
    Property CALC_METHOD As CalculationMethod
        Get
            Return EdmFunctions.ConvertCalculationMethod(CALC_METHOD_STR)
        End Get
        Set(value As CalculationMethod)
            CALC_METHOD_STR = value.GetDescription()
        End Set
    End Property

    Private _LOG_HS_STR As String

    ''' <summary>
    ''' LOG_HS
    ''' </summary>
    ''' <value>Flag for Specification Change History logging.
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' NullableBool view over LOG_HS_STR.
    ''' </summary>
    Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String

    ''' <summary>
    ''' ALLOW_MODIFY
    ''' </summary>
    ''' <value>Flag to allow modify specifications, this includes minimum and maximum values.
    ''' Possible value: 
    ''' N  = Not Allowed
    ''' Y  = Allowed
    ''' SC = Specifications of Parameter can be changed. For example, if a Profile is activated , Minimum and Maximum Limit can be changed even within an running spec plan release
    ''' EC = Profile Element specifications can be modified
    ''' PC = Profile element changes are possible
    ''' AL = Everything allowed</value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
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
    ''' ALLOW_MODIFY_STR text is converted by ConvertAllowModify and exposed to IEntityWithLifecycle
    ''' callers; any value the setter writes is the enum's description.
    ''' </summary>
    Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String

    ''' <summary>
    ''' ACTIVE
    ''' </summary>
    ''' <value>Flag to decide if a profile can be assigned to a new Product Specification Structure hierarchy
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Part of configuration properties
    ''' </remarks>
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
    ''' Exposed to IDeactivatableEntity callers; reads parse ACTIVE_STR, and writes replace it with
    ''' the description of the NullableBool value.
    ''' </summary>
    Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Private _AR_STR As String

    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' AR is the typed form of AR_STR; the private AccessRight interface property reads and writes
    ''' through here.
    ''' </summary>
    Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    Private _TRANSFERRED_STR As String

    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' TRANSFERRED is kept out of serialization, while TRANSFERRED_STR carries no such attribute.
    ''' </summary>
    <IgnoreSerialization>
    Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' UNIQUE_ID
    ''' </summary>
    ''' <value>Technical Identification
    ''' </value>
    ''' <returns>
    ''' </returns>
    ''' <remarks>Audit Parameter
    ''' </remarks>
    <IgnoreSerialization>
    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

#End Region

#Region "IEntityWithLifecycle "

    ''' <summary>
    ''' Left Nothing until first read, so instances that never evaluate a lifecycle allocate no
    ''' list.
    ''' </summary>
    Dim mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Creates the list on first access and returns that same instance afterwards, so
            ' entries a caller appends stay on this entity.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

#End Region

#Region "transient props for unit conversion"

    ''' <summary>
    ''' Backing store for WHAT, read directly by the setter's check.
    ''' </summary>
    Private Property mWHAT As String
    Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Propagated description, every later assignment is ignored. For
            ' example, after WHAT is set to Propagated, setting it to any other text leaves it
            ' unchanged.
            If mWHAT = Global.RnD.Common.Enums.What.Propagated.GetDescription() Then Return
            mWHAT = value
        End Set
    End Property

    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    ''' <summary>
    ''' TR_SEQ and EV_SEQ are plain numbers supplied for IAuditable.
    ''' </summary>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "IAuditable"

    ''' <summary>
    ''' Enables/Disables logging the history of entity changes.
    ''' Default value - True.
    ''' </summary>
    ''' <remarks>Obsolete</remarks>
    <Obsolete("Removed after restructuring history")>
    Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns this instance, so code that reaches the auditable entity through IHasAuditableEntity
    ''' works on this same object.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation Properties"

    ''' <summary>
    ''' Navigation properties are Overridable, which Entity Framework needs to substitute
    ''' lazy-loading proxies.
    ''' </summary>
    Public Overridable Property RndvPpPr As ICollection(Of RndvPpPr)

    ''' <summary>
    ''' RndvPrMt carries the ChildAssociationsObject attribute; other collections here do not.
    ''' </summary>
    <ChildAssociationsObject>
    Public Overridable Property RndvPrMt As ICollection(Of RndvPrMt)

    Public Overridable Property RndvScPa As ICollection(Of RndvScPa)

    ''' <summary>
    ''' Marked AccessRightObject; it is also the source of the AccessRights list.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvPrAc As ICollection(Of RndvPrAc)

    ''' <summary>
    ''' Single-reference navigations are not created by the constructor and remain Nothing until set
    ''' or loaded.
    ''' </summary>
    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

    Public Overridable Property RndvPrCy As ICollection(Of RndvPrCy)

    Public Overridable Property RndvPpPrAu As ICollection(Of RndvPpPrAu)

    Public Overridable Property RndvPrAu As ICollection(Of RndvPrAu)

    Public Overridable Property RndvPpPr1 As ICollection(Of RndvPpPr)

    ''' <summary>
    ''' Target of AttachLanguageEntity and source of LanguageView.
    ''' </summary>
    Public Overridable Property RndvPrLang As ICollection(Of RndvPrLang)

    Public Overridable Property RndvIpIePs As ICollection(Of RndvIpIePs)

    Public Overridable Property RndvEnIiPs As ICollection(Of RndvEnIiPs)

#End Region

    ''' <summary>
    ''' Text form is produced by RnDConnection.GetStringFunction for this entity rather than built
    ''' here.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

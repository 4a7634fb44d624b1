' Defines an Entity Framework entity for a chart record keyed by CH. It carries translatable text,
' audit, lifecycle and access-right fields, and navigation collections. Each translatable string
' has a MAIN and a COMPUTED backing property. Its setter blanks whitespace to Nothing, then either
' hands the value to UpdateLanguageInstanceDelegate or writes MAIN, and writes COMPUTED on both
' paths; the getter reads COMPUTED while a delegate is attached and MAIN otherwise. Enum-typed
' properties are persisted as description strings in matching *_STR properties and parsed back
' through EdmFunctions on every read. LocalizablePropertyNameMapping pairs this entity's language
' properties with those of RndvCyLang, reached through the RndvCy parent.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' Tags the entity as ObjectType.Chart and names RndvChHs and RndvChHsDetails as its history table
''' and history detail types.
''' </summary>
<ObjectType(ObjectType.Chart, 4)>
<HistoryTable(GetType(RndvChHs))>
<HistoryDetails(GetType(RndvChHsDetails))>
Public Class RndvCh
    Inherits BaseEntity
    Implements IEventRules
    Implements IEntityWithAccessRights
    Implements IHasLanguageEntity
    Implements IHasDescriptions
    Implements IHasParentLanguageEntity
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IEntityWithExecDates
    Implements IDeactivatableEntity
    Implements IHasSequence
    Implements IStatusChangingEntity
    Implements IEntityWithLastComment

    ''' <summary> Short Description  [Translatable Applicative Value]  </summary>
    <Filterable, IgnoreTrack>
    Public Property OBJ_SHORT_DESC As String
        Get
            ' While a delegate is attached, the getter returns COMPUTED because the setter never
            ' writes MAIN on that path; COMPUTED holds the last value assigned on this instance.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return OBJ_SHORT_DESC_COMPUTED
            Else
                Return OBJ_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace-only input becomes Nothing, so "" and "   " are both stored as
            ' Nothing rather than as blank text.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single looks up the metadata entry named "OBJ_SHORT_DESC" among the localizable
                ' properties cached under "RndvCh" and throws unless exactly one entry matches.
                ' The delegate receives that metadata, the normalized value and this entity.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "OBJ_SHORT_DESC"), value, Me)
            Else
                OBJ_SHORT_DESC_MAIN = value
            End If
            ' Runs on both branches so that the getter, when a delegate is attached, returns
            ' exactly the value just set.
            OBJ_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary> Description  [Translatable Applicative Value]  </summary>
    <Filterable, IgnoreTrack>
    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' Same storage switch as OBJ_SHORT_DESC; DESCRIPTION also satisfies IHasDescriptions,
            ' so interface callers get the same MAIN or COMPUTED choice.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The literal passed to Single must equal the property name, so renaming this
                ' property means updating the string here and in LocalizablePropertyNameMapping.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property
    ''' <summary> [Rule 1]  [Rules Validation]  </summary>
    <Filterable, IgnoreTrack>
    Public Property VALID_SQC_RULE1 As String
        Get
            ' VALID_SQC_RULE1 through VALID_SQC_RULE7 repeat the same pattern. Each has its own
            ' MAIN and COMPUTED pair and its own metadata lookup by name, and all seven appear in
            ' the parent mapping below.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALID_SQC_RULE1_COMPUTED
            Else
                Return VALID_SQC_RULE1_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' If the metadata cache has no "VALID_SQC_RULE1" entry for "RndvCh", Single throws
                ' here; this only happens while a delegate is attached.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "VALID_SQC_RULE1"), value, Me)
            Else
                VALID_SQC_RULE1_MAIN = value
            End If
            VALID_SQC_RULE1_COMPUTED = value
        End Set
    End Property
    ''' <summary> [Rule 2]  [Rules Validation]  </summary>
    <Filterable, IgnoreTrack>
    Public Property VALID_SQC_RULE2 As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALID_SQC_RULE2_COMPUTED
            Else
                Return VALID_SQC_RULE2_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Same delegate path as the other rules; a whitespace value such as " " reaches
                ' the delegate as Nothing.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "VALID_SQC_RULE2"), value, Me)
            Else
                VALID_SQC_RULE2_MAIN = value
            End If
            VALID_SQC_RULE2_COMPUTED = value
        End Set
    End Property
    ''' <summary> [Rule 3]  [Rules Validation]  </summary>
    <Filterable, IgnoreTrack>
    Public Property VALID_SQC_RULE3 As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALID_SQC_RULE3_COMPUTED
            Else
                Return VALID_SQC_RULE3_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "VALID_SQC_RULE3"), value, Me)
            Else
                VALID_SQC_RULE3_MAIN = value
            End If
            VALID_SQC_RULE3_COMPUTED = value
        End Set
    End Property
    ''' <summary> [Rule 4]  [Rules Validation]  </summary>
    <Filterable, IgnoreTrack>
    Public Property VALID_SQC_RULE4 As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALID_SQC_RULE4_COMPUTED
            Else
                Return VALID_SQC_RULE4_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The value is passed after blank normalization, and COMPUTED is still updated
                ' below even though MAIN is left untouched.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "VALID_SQC_RULE4"), value, Me)
            Else
                VALID_SQC_RULE4_MAIN = value
            End If
            VALID_SQC_RULE4_COMPUTED = value
        End Set
    End Property
    ''' <summary> [Rule 5]  [Rules Validation]  </summary>
    <Filterable, IgnoreTrack>
    Public Property VALID_SQC_RULE5 As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALID_SQC_RULE5_COMPUTED
            Else
                Return VALID_SQC_RULE5_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "VALID_SQC_RULE5"), value, Me)
            Else
                VALID_SQC_RULE5_MAIN = value
            End If
            VALID_SQC_RULE5_COMPUTED = value
        End Set
    End Property
    ''' <summary> [Rule 6]  [Rules Validation]  </summary>
    <Filterable, IgnoreTrack>
    Public Property VALID_SQC_RULE6 As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALID_SQC_RULE6_COMPUTED
            Else
                Return VALID_SQC_RULE6_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Same metadata lookup by name as the other rules; only the literal differs.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "VALID_SQC_RULE6"), value, Me)
            Else
                VALID_SQC_RULE6_MAIN = value
            End If
            VALID_SQC_RULE6_COMPUTED = value
        End Set
    End Property
    ''' <summary> [Rule 7]  [Rules Validation]  </summary>
    <Filterable, IgnoreTrack>
    Public Property VALID_SQC_RULE7 As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return VALID_SQC_RULE7_COMPUTED
            Else
                Return VALID_SQC_RULE7_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Last of the seven rule properties; like the others it writes MAIN only when no
                ' delegate is attached.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCh").Single(Function(x) x.Name = "VALID_SQC_RULE7"), value, Me)
            Else
                VALID_SQC_RULE7_MAIN = value
            End If
            VALID_SQC_RULE7_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' New instances start with history recording on and with empty child collections. That lets
    ''' AttachLanguageEntity, LanguageView and AccessRights work on an unsaved entity without a
    ''' Nothing collection.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        RndvChAc = New HashSet(Of RndvChAc)
        RndvChAu = New HashSet(Of RndvChAu)
        RndvChDpPa = New HashSet(Of RndvChDpPa)
        RndvChLang = New HashSet(Of RndvChLang)
    End Sub

    ''' <summary>
    ''' Explicit interface member that forwards to AR. Reads therefore parse AR_STR each time, and
    ''' writes store the enum's description text.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for UpdateLanguageInstanceDelegate; whether it is Nothing decides, for every
    ''' translatable property, which backing property is read and written.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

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
    ''' Builds a new list from RndvChLang on every call, so adding to the returned list does not
    ''' change RndvChLang; use AttachLanguageEntity to add a language row.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvChLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' A Nothing argument is ignored. Any other argument is converted to RndvChLang when added, so
    ''' it must actually be an RndvChLang instance.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvChLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' Returns a fresh list built from the RndvChAc rows on each read.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvChAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' The parent for language fallback is the RndvCy navigation, which is Nothing when no related
    ''' RndvCy is set or loaded.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvCy
        End Get
    End Property

    ''' <summary>
    ''' The mapping is cached under the runtime type name; the dictionary argument is built on every
    ''' call, but only the first one stored under that key is kept and returned. DESCRIPTION and the
    ''' seven rules are mapped, while OBJ_SHORT_DESC has no parent counterpart here.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                {GetType(RndvChLang).GetProperty("DESCRIPTION"), GetType(RndvCyLang).GetProperty("DESCRIPTION")},
                {GetType(RndvChLang).GetProperty("VALID_SQC_RULE1"), GetType(RndvCyLang).GetProperty("VALID_SQC_RULE1")},
                {GetType(RndvChLang).GetProperty("VALID_SQC_RULE2"), GetType(RndvCyLang).GetProperty("VALID_SQC_RULE2")},
                {GetType(RndvChLang).GetProperty("VALID_SQC_RULE3"), GetType(RndvCyLang).GetProperty("VALID_SQC_RULE3")},
                {GetType(RndvChLang).GetProperty("VALID_SQC_RULE4"), GetType(RndvCyLang).GetProperty("VALID_SQC_RULE4")},
                {GetType(RndvChLang).GetProperty("VALID_SQC_RULE5"), GetType(RndvCyLang).GetProperty("VALID_SQC_RULE5")},
                {GetType(RndvChLang).GetProperty("VALID_SQC_RULE6"), GetType(RndvCyLang).GetProperty("VALID_SQC_RULE6")},
                {GetType(RndvChLang).GetProperty("VALID_SQC_RULE7"), GetType(RndvCyLang).GetProperty("VALID_SQC_RULE7")}
            })
        End Get
    End Property

    ''' <summary>
    ''' Primary key of the entity, marked as entity key position 1.
    ''' </summary>
    <EntityKey(1)> Public Property CH As Decimal

    Public Property CY As Decimal?

    Public Property CY_VERSION As Decimal?

    Private _DESCRIPTION_COMPUTED As String

    ''' <summary>
    ''' Raw storage for DESCRIPTION. The protected setter keeps outside code from writing it
    ''' directly, so changes go through DESCRIPTION and its delegate logic.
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

    ''' <summary>
    ''' Backing field for DESCRIPTION_MAIN, which DESCRIPTION writes only while no language delegate
    ''' is attached.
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

    Public Property CHART_TITLE As String

    Public Property X_AXIS_TITLE As String

    Public Property Y_AXIS_TITLE As String

    Public Property Y_AXIS_UNIT As String

    <Filterable> Public Property CREATION_DATE As DateTimeOffset?

    Public Property DATAPOINT_CNT As Decimal?

    Public Property DATAPOINT_UNIT As String

    Public Property XR_MEASUREMENTS As Decimal?

    Public Property XR_MAX_CHARTS As Decimal?

    <Filterable> Public Property SQC_AVG As Double?

    <Filterable> Public Property SQC_STD_DEV As Double?

    <Filterable> Public Property SQC_AVG_RANGE As Double?

    <Filterable> Public Property SQC_STD_DEV_RANGE As Double?

    ''' <summary>
    ''' Open time at execution [Open Time]
    ''' </summary>
    Public Property EXEC_START_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_START_DATE

    ''' <summary>
    ''' Close time at execution [Close Time]
    ''' </summary>
    Public Property EXEC_END_DATE As DateTimeOffset? Implements IEntityWithExecDates.EXEC_END_DATE

    Public Property ASSIGN_CF As String

    Public Property VALID_CF As String

    <Filterable> Public Property VISUAL_CF As String

    ''' <summary>
    ''' The fourteen fields and properties from here to VALID_SQC_RULE7_MAIN are the COMPUTED and
    ''' MAIN backing pairs for the seven rule properties. They are public only for reading, with
    ''' protected setters.
    ''' </summary>
    Private _VALID_SQC_RULE1_COMPUTED As String

    <Obsolete>
    Public Property VALID_SQC_RULE1_COMPUTED As String
        Get
            Return _VALID_SQC_RULE1_COMPUTED
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE1_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for VALID_SQC_RULE1_MAIN, the value that VALID_SQC_RULE1 returns when no
    ''' delegate is attached.
    ''' </summary>
    Private _VALID_SQC_RULE1_MAIN As String

    <Obsolete>
    Public Property VALID_SQC_RULE1_MAIN As String
        Get
            Return _VALID_SQC_RULE1_MAIN
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE1_MAIN = value
        End Set
    End Property

    Private _VALID_SQC_RULE2_COMPUTED As String

    <Obsolete>
    Public Property VALID_SQC_RULE2_COMPUTED As String
        Get
            Return _VALID_SQC_RULE2_COMPUTED
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE2_COMPUTED = value
        End Set
    End Property

    Private _VALID_SQC_RULE2_MAIN As String

    <Obsolete>
    Public Property VALID_SQC_RULE2_MAIN As String
        Get
            Return _VALID_SQC_RULE2_MAIN
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE2_MAIN = value
        End Set
    End Property

    Private _VALID_SQC_RULE3_COMPUTED As String

    <Obsolete>
    Public Property VALID_SQC_RULE3_COMPUTED As String
        Get
            Return _VALID_SQC_RULE3_COMPUTED
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE3_COMPUTED = value
        End Set
    End Property

    Private _VALID_SQC_RULE3_MAIN As String

    <Obsolete>
    Public Property VALID_SQC_RULE3_MAIN As String
        Get
            Return _VALID_SQC_RULE3_MAIN
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE3_MAIN = value
        End Set
    End Property

    Private _VALID_SQC_RULE4_COMPUTED As String

    <Obsolete>
    Public Property VALID_SQC_RULE4_COMPUTED As String
        Get
            Return _VALID_SQC_RULE4_COMPUTED
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE4_COMPUTED = value
        End Set
    End Property

    Private _VALID_SQC_RULE4_MAIN As String

    <Obsolete>
    Public Property VALID_SQC_RULE4_MAIN As String
        Get
            Return _VALID_SQC_RULE4_MAIN
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE4_MAIN = value
        End Set
    End Property

    Private _VALID_SQC_RULE5_COMPUTED As String

    <Obsolete>
    Public Property VALID_SQC_RULE5_COMPUTED As String
        Get
            Return _VALID_SQC_RULE5_COMPUTED
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE5_COMPUTED = value
        End Set
    End Property

    Private _VALID_SQC_RULE5_MAIN As String

    <Obsolete>
    Public Property VALID_SQC_RULE5_MAIN As String
        Get
            Return _VALID_SQC_RULE5_MAIN
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE5_MAIN = value
        End Set
    End Property

    Private _VALID_SQC_RULE6_COMPUTED As String

    <Obsolete>
    Public Property VALID_SQC_RULE6_COMPUTED As String
        Get
            Return _VALID_SQC_RULE6_COMPUTED
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE6_COMPUTED = value
        End Set
    End Property

    Private _VALID_SQC_RULE6_MAIN As String

    <Obsolete>
    Public Property VALID_SQC_RULE6_MAIN As String
        Get
            Return _VALID_SQC_RULE6_MAIN
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE6_MAIN = value
        End Set
    End Property

    Private _VALID_SQC_RULE7_COMPUTED As String

    <Obsolete>
    Public Property VALID_SQC_RULE7_COMPUTED As String
        Get
            Return _VALID_SQC_RULE7_COMPUTED
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE7_COMPUTED = value
        End Set
    End Property

    Private _VALID_SQC_RULE7_MAIN As String

    <Obsolete>
    Public Property VALID_SQC_RULE7_MAIN As String
        Get
            Return _VALID_SQC_RULE7_MAIN
        End Get
        Protected Set(value As String)
            _VALID_SQC_RULE7_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Plain persisted value; unlike the translatable properties, it has no blank normalization or
    ''' delegate routing.
    ''' </summary>
    Public Property XR_SERIE_SEQ As Decimal?

    ''' <summary>
    ''' [Last Comment]  [Timestamp]
    ''' </summary>
    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Public Property CH_CLASS As String

    ''' <summary>
    ''' [Latest Lc]  [Latest L]
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    ''' <summary>
    ''' [Latest Lc Version]
    ''' </summary>
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    ''' <summary>
    ''' [Status Snapshot]  [Status Italic Brackets]
    ''' </summary>
    Public Property SS As Decimal? Implements IStatusChangingEntity.SS

    ''' <summary>
    ''' Backs SHORT_DESC, which is a plain string distinct from OBJ_SHORT_DESC. It has no whitespace
    ''' normalization and no language delegate.
    ''' </summary>
    Private _CH_VALUE As String

    <Filterable>
    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            Return _CH_VALUE
        End Get
        Set(value As String)
            _CH_VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Persisted text form of LOG_HS; the typed property below is the intended way to read and
    ''' write it.
    ''' </summary>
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

    ''' <summary>
    ''' The getter parses LOG_HS_STR with ConvertNullableBool, and the setter stores the enum's
    ''' description. A round trip therefore depends on ConvertNullableBool accepting the text that
    ''' GetDescription produces.
    ''' </summary>
    Public Property LOG_HS As NullableBool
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
    ''' Same string-backed conversion as LOG_HS, using ConvertAllowModify; this also satisfies
    ''' IStatusChangingEntity.ALLOW_MODIFY.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IStatusChangingEntity.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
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
    ''' Satisfies IDeactivatableEntity and is stored as description text in ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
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
    ''' Typed view of AR_STR; the AccessRight interface property forwards here, so both always
    ''' agree.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' CONTEXT and CONTEXT_KEY1 to CONTEXT_KEY5 are plain filterable columns with no conversion
    ''' logic.
    ''' </summary>
    <Filterable> Public Property CONTEXT As Decimal

    <Filterable> Public Property CONTEXT_KEY1 As String

    <Filterable> Public Property CONTEXT_KEY2 As String

    <Filterable> Public Property CONTEXT_KEY3 As String

    <Filterable> Public Property CONTEXT_KEY4 As String

    <Filterable> Public Property CONTEXT_KEY5 As String

    Private _OBJECT_STR As String

    <Obsolete>
    Public Property OBJECT_STR As String
        Get
            Return _OBJECT_STR
        End Get
        Protected Set(value As String)
            _OBJECT_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The name is bracketed because OBJECT is a Visual Basic keyword; the value is parsed from
    ''' OBJECT_STR with ConvertObjectType.
    ''' </summary>
    Public Property [OBJECT] As ObjectType
        Get
            Return EdmFunctions.ConvertObjectType(OBJECT_STR)
        End Get
        Set(value As ObjectType)
            OBJECT_STR = value.GetDescription
        End Set
    End Property

    Private _SORT_BY_X_STR As String

    <Obsolete>
    Public Property SORT_BY_X_STR As String
        Get
            Return _SORT_BY_X_STR
        End Get
        Protected Set(value As String)
            _SORT_BY_X_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool-to-description storage as LOG_HS and ACTIVE, backed by SORT_BY_X_STR.
    ''' </summary>
    Public Property SORT_BY_X As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(SORT_BY_X_STR)
        End Get
        Set(value As NullableBool)
            SORT_BY_X_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Backing field for OBJ_SHORT_DESC_COMPUTED, which the OBJ_SHORT_DESC setter writes on every
    ''' assignment.
    ''' </summary>
    Private _OBJ_SHORT_DESC_COMPUTED As String

    <Obsolete>
    Public Property OBJ_SHORT_DESC_COMPUTED As String
        Get
            Return _OBJ_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _OBJ_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for OBJ_SHORT_DESC_MAIN, which is written only when no language delegate is
    ''' attached.
    ''' </summary>
    Private _OBJ_SHORT_DESC_MAIN As String

    <Obsolete>
    Public Property OBJ_SHORT_DESC_MAIN As String
        Get
            Return _OBJ_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _OBJ_SHORT_DESC_MAIN = value
        End Set
    End Property

    Public Property SQC_MIN As Double?

    Public Property SQC_MAX As Double?

    ''' <summary>
    ''' Created lazily by LifeCycleEvaluationPath, so an entity that is never evaluated allocates no
    ''' list.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    <IgnoreSerialization>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The first read creates an empty list, so callers never receive Nothing and can add
            ' to the returned list directly.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Private backing store for WHAT; it is Nothing until WHAT is first assigned.
    ''' </summary>
    Private Property mWHAT As String


    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the LifeCycleDeleteSession description, later assignments are
            ' ignored. For example, after setting that value, assigning another value leaves WHAT
            ' unchanged. While mWHAT is Nothing the comparison treats it as empty text, so the
            ' first assignment succeeds.
            If mWHAT <> RnD.Common.Enums.What.LifeCycleDeleteSession.GetDescription Then mWHAT = value
        End Set
    End Property


    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION


    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' Get or Set the flag that allows to do History Recording
    ''' </summary>
    ''' <value>Boolean that represents if history is enabled</value>
    ''' <returns>Boolean that represents if history is enabled</returns>
    ''' <remarks>Set to false when no History recording is required </remarks>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity acts as its own auditable object, so audit code reaches WHAT, TR_SEQ, EV_SEQ and
    ''' EnableHistory on this same instance.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Access-right rows for this chart; AccessRights exposes them as IAccessRightEntity.
    ''' </summary>
    <AccessRightObject> Public Overridable Property RndvChAc As ICollection(Of RndvChAc)

    Public Overridable Property RndvChAu As ICollection(Of RndvChAu)

    Public Overridable Property RndvChDpPa As ICollection(Of RndvChDpPa)

    ''' <summary>
    ''' Parent record returned by ParentView for language fallback; it is marked as configurational
    ''' by attribute.
    ''' </summary>
    <ConfigurationalObject> Public Overridable Property RndvCy As RndvCy

    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' Language rows behind LanguageView and AttachLanguageEntity; the constructor initializes it
    ''' to an empty set.
    ''' </summary>
    Public Overridable Property RndvChLang As ICollection(Of RndvChLang)

    Public Overrides Function ToString() As String
        ' Text form is produced by RnDConnection.GetStringFunction rather than built from the
        ' entity's own fields.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

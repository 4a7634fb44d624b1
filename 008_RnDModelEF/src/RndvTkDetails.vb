' Holds one detail row identified by TK, VERSION, COL_ID and SEQ. Each row carries two localizable
' texts, several enum-like settings stored as strings, audit fields, and links to a SQL entity and
' to a collection of language rows. DSP_TITLE and DEF_VAL send reads and writes through a language
' delegate when one is attached, and through the *_MAIN fields otherwise. Every write is also
' copied into the matching *_COMPUTED field. Enum properties such as HIDDEN or DSP_TP convert to
' and from their *_STR fields with EdmFunctions and GetDescription, so the string field is the
' only stored value. WHAT, TR_SEQ, EV_SEQ and EnableHistory make up the audit state, and the class
' attributes name the history types.
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums
Imports RnD.Common
Imports RnD.Model.EF.Attributes

<HistoryTable(GetType(RndvTkHs))>
<HistoryDetails(GetType(RndvTkDetailsHsDetails))>
Partial Public Class RndvTkDetails
    Inherits BaseEntity
    Implements Common.Interfaces.IHasLanguageEntity, Common.IEntity, Common.History.IAuditable, RnD.Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IHasSqlEntity(Of RndvTkDetailsSql)
    ''' <summary>
    ''' Starts with history switched on and an empty language collection, so AttachLanguageEntity
    ''' and LanguageView work on a new instance before any data is loaded.
    ''' </summary>
    Public Sub New()
        EnableHistory = True
        Me.RndvTkDetailsLang = New HashSet(Of RndvTkDetailsLang)()
    End Sub
    ''' <summary>
    ''' Reads DSP_TITLE_COMPUTED while a language delegate is attached and DSP_TITLE_MAIN otherwise,
    ''' so the field you see depends on whether the delegate has been set.
    ''' </summary>
    <IgnoreTrack()>
    Public Property DSP_TITLE As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only input is stored as Nothing; setting "  " with no delegate
            ' leaves both DSP_TITLE_MAIN and DSP_TITLE_COMPUTED as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Hands the value to the delegate together with this property's metadata from
                ' LanguageMetadataCache, and DSP_TITLE_MAIN is not touched on this path; Single
                ' throws if the cache holds no entry or more than one entry named DSP_TITLE for
                ' this class, and then no field is changed.
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvTkDetails)).Single(Function(x) x.Name = NameOf(DSP_TITLE)), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If

            ' Runs on both paths, so the getter, which returns the computed field while a delegate
            ' is attached, shows the value just set at once.
            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as DSP_TITLE, applied to DEF_VAL_MAIN and DEF_VAL_COMPUTED.
    ''' </summary>
    <IgnoreTrack()>
    Public Property DEF_VAL As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DEF_VAL_COMPUTED
            Else
                Return DEF_VAL_MAIN
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Metadata is looked up by the name DEF_VAL; a missing or duplicated cache entry
                ' makes Single throw before DEF_VAL_MAIN or DEF_VAL_COMPUTED changes.
                UpdateLanguageInstanceDelegate.Invoke(Common.MetaData.LanguageMetadataCache.LocalizableProperties(NameOf(RndvTkDetails)).Single(Function(x) x.Name = NameOf(DEF_VAL)), value, Me)
            Else
                DEF_VAL_MAIN = value
            End If

            DEF_VAL_COMPUTED = value
        End Set
    End Property

    Public Property AddLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance
    ''' <summary>
    ''' Private, so outside code reaches it only through the IHasLanguageEntity interface or through
    ''' AddLanguageInstanceDelegate.
    ''' </summary>
    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As Common.Interfaces.AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(ByVal value As Common.Interfaces.AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' ToList builds a new list on each call, so adding to or removing from the returned list does
    ''' not change RndvTkDetailsLang; use AttachLanguageEntity to add a row.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvTkDetailsLang.Cast(Of Common.Interfaces.ILanguageEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored without error; any other entity is added to RndvTkDetailsLang, which the
    ''' constructor creates as a HashSet, so an equal row already present is not added twice.
    ''' </summary>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As Common.Interfaces.ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            Me.RndvTkDetailsLang.Add(aLangEntity)
        End If
    End Sub

    Private _TK As Decimal
    ''' <summary>
    ''' First of four key parts, with VERSION (2), COL_ID (3) and SEQ (7); the numbers give the key
    ''' order and need not be consecutive.
    ''' </summary>
    <EntityKey(1)>
    Public Property TK As Decimal
        Get
            Return _TK
        End Get
        Set(ByVal value As Decimal)
            _TK = value
        End Set
    End Property

    Private _VERSION As Decimal
    <EntityKey(2)>
    Public Property VERSION As Decimal
        Get
            Return _VERSION
        End Get
        Set(ByVal value As Decimal)
            _VERSION = value
        End Set
    End Property

    Private _COL_ID As String
    <EntityKey(3)>
    Public Property COL_ID As String
        Get
            Return _COL_ID
        End Get
        Set(ByVal value As String)
            _COL_ID = value
        End Set
    End Property

    Private _COL_TP As String
    Public Property COL_TP As String
        Get
            Return _COL_TP
        End Get
        Set(ByVal value As String)
            _COL_TP = value
        End Set
    End Property

    Private _DSP_TITLE_COMPUTED As String
    ''' <summary>
    ''' Holds the last value written through DSP_TITLE; the protected setter means outside code
    ''' changes it only through DSP_TITLE.
    ''' </summary>
    <Obsolete()>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DSP_TITLE_MAIN As String
    ''' <summary>
    ''' Base text that DSP_TITLE reads when no language delegate is attached, and writes only on
    ''' that same path.
    ''' </summary>
    <Obsolete()>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Private _SEQ As Decimal
    ''' <summary>
    ''' Fourth key part; together with TK, VERSION and COL_ID it identifies the row.
    ''' </summary>
    <EntityKey(7)>
    Public Property SEQ As Decimal
        Get
            Return _SEQ
        End Get
        Set(ByVal value As Decimal)
            _SEQ = value
        End Set
    End Property

    Private _ORDER_NR As Decimal
    Public Property ORDER_NR As Decimal
        Get
            Return _ORDER_NR
        End Get
        Set(ByVal value As Decimal)
            _ORDER_NR = value
        End Set
    End Property

    Private _OPERAT As String
    Public Property OPERAT As String
        Get
            Return _OPERAT
        End Get
        Set(ByVal value As String)
            _OPERAT = value
        End Set
    End Property

    Private _DEF_VAL_COMPUTED As String
    ''' <summary>
    ''' Last value written through DEF_VAL, returned by DEF_VAL while a delegate is attached.
    ''' </summary>
    <Obsolete()>
    Public Property DEF_VAL_COMPUTED As String
        Get
            Return _DEF_VAL_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DEF_VAL_COMPUTED = value
        End Set
    End Property

    Private _DEF_VAL_MAIN As String
    ''' <summary>
    ''' Base value that DEF_VAL reads and writes when no language delegate is attached.
    ''' </summary>
    <Obsolete()>
    Public Property DEF_VAL_MAIN As String
        Get
            Return _DEF_VAL_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DEF_VAL_MAIN = value
        End Set
    End Property

    Private _HIDDEN_STR As String
    ''' <summary>
    ''' Stored text form of HIDDEN; HIDDEN parses it with EdmFunctions.ConvertThreeState and writes
    ''' the enum's description back, so the two always describe the same value.
    ''' </summary>
    <Obsolete()>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(ByVal value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    Public Property HIDDEN As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(ByVal value As ThreeState)
            HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Private _IS_PROTECTED_STR As String
    ''' <summary>
    ''' String storage for IS_PROTECTED, using the same conversion pattern as HIDDEN.
    ''' </summary>
    <Obsolete()>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(ByVal value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(ByVal value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _MANDATORY_STR As String
    ''' <summary>
    ''' String storage for MANDATORY, using the same conversion pattern as HIDDEN.
    ''' </summary>
    <Obsolete()>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(Value As String)
            _MANDATORY_STR = Value
        End Set
    End Property

    Public Property MANDATORY As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(Value As ThreeState)
            MANDATORY_STR = Value.GetDescription
        End Set
    End Property

    Private _COL_ASC As String
    Public Property COL_ASC As String
        Get
            Return _COL_ASC
        End Get
        Set(ByVal value As String)
            _COL_ASC = value
        End Set
    End Property

    Private _DSP_LEN As Nullable(Of Decimal)
    Public Property DSP_LEN As Nullable(Of Decimal)
        Get
            Return _DSP_LEN
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            _DSP_LEN = value
        End Set
    End Property

    Private _VALUE_LIST_TP_STR As String
    ''' <summary>
    ''' String storage for VALUE_LIST_TP, parsed with EdmFunctions.ConvertValueListType.
    ''' </summary>
    <Obsolete()>
    Public Property VALUE_LIST_TP_STR As String
        Get
            Return _VALUE_LIST_TP_STR
        End Get
        Protected Set(ByVal value As String)
            _VALUE_LIST_TP_STR = value
        End Set
    End Property

    Public Property VALUE_LIST_TP As ValueListType
        Get
            Return EdmFunctions.ConvertValueListType(VALUE_LIST_TP_STR)
        End Get
        Set(ByVal value As ValueListType)
            VALUE_LIST_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _OPERAT_PROTECT As String
    Public Property OPERAT_PROTECT As String
        Get
            Return _OPERAT_PROTECT
        End Get
        Set(ByVal value As String)
            _OPERAT_PROTECT = value
        End Set
    End Property

    Private _DSP_TP_STR As String
    ''' <summary>
    ''' String storage for DSP_TP, parsed with EdmFunctions.ConvertDisplayType.
    ''' </summary>
    <Obsolete()>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(ByVal value As String)
            _DSP_TP_STR = value
        End Set
    End Property

    Public Property DSP_TP As DisplayType
        Get
            Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(ByVal value As DisplayType)
            DSP_TP_STR = value.GetDescription()
        End Set
    End Property

    Private _MIN_NR_CHAR As Decimal
    Public Property MIN_NR_CHAR As Decimal
        Get
            Return _MIN_NR_CHAR
        End Get
        Set(ByVal value As Decimal)
            _MIN_NR_CHAR = value
        End Set
    End Property

    Private _USE_MULTI_LANG_STR As String
    ''' <summary>
    ''' String storage for USE_MULTI_LANG, parsed with EdmFunctions.ConvertNullableBool.
    ''' </summary>
    <Obsolete()>
    Public Property USE_MULTI_LANG_STR As String
        Get
            Return _USE_MULTI_LANG_STR
        End Get
        Protected Set(ByVal value As String)
            _USE_MULTI_LANG_STR = value
        End Set
    End Property

    Public Property USE_MULTI_LANG As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(USE_MULTI_LANG_STR)
        End Get
        Set(ByVal value As NullableBool)
            USE_MULTI_LANG_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' Plain storage for WHAT; unlike the public setter, this setter skips the PROTECTED check.
    ''' </summary>
    Private _mWHAT As String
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
            ' Once the stored value equals the description of What.PROTECTED, later assignments
            ' are dropped, so setting any new value after PROTECTED leaves PROTECTED in place.
            If mWHAT = Common.Enums.What.PROTECTED.GetDescription Then       ' What nicht mehr ändern, wenn vorher "Protected" (Rest)
                Exit Property
            End If
            mWHAT = value
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements RnD.Common.History.IAuditable.EV_SEQ
    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory
    ''' <summary>
    ''' Returns this same object, because the entity carries its own audit fields.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements Common.Interfaces.IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    Public Property RndvTkDetailsSql As RndvTkDetailsSql
    ''' <summary>
    ''' Reads and writes _RndvTkDetailsSql, the backing field of the RndvTkDetailsSql auto-property
    ''' above, so both properties hold one shared value.
    ''' </summary>
    Public Overridable Property SqlNavigationProperty As RndvTkDetailsSql Implements Common.Interfaces.IHasSqlEntity(Of RndvTkDetailsSql).SqlNavigationProperty
        Get
            Return _RndvTkDetailsSql
        End Get
        Set(ByVal value As RndvTkDetailsSql)
            _RndvTkDetailsSql = value
        End Set
    End Property
    Private _RndvTkDetailsLang As ICollection(Of RndvTkDetailsLang)
    Public Overridable Property RndvTkDetailsLang As ICollection(Of RndvTkDetailsLang)
        Get
            Return _RndvTkDetailsLang
        End Get
        Set(ByVal value As ICollection(Of RndvTkDetailsLang))
            _RndvTkDetailsLang = value
        End Set
    End Property
    ''' <summary>
    ''' The text comes from RnDConnection.GetStringFunction, so its format is decided there and not
    ''' in this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

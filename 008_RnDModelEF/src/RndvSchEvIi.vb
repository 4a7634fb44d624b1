' Defines an Entity Framework entity for one info field row, keyed by EV, IC, ICNODE and IINODE,
' with navigation to its RndvIe, language rows, access-right rows and parent rows. Flag and enum
' values are stored as string columns (the *_STR properties) and exposed as enums, converted by
' EdmFunctions on read and by GetDescription on write. The three localizable texts (II_SHORT_DESC,
' VALUE/IIVALUE, DSP_TITLE) keep a _MAIN copy and a _COMPUTED copy, and
' AddLanguageInstanceDelegate decides which one is read and where writes go. Private explicit
' interface members forward onto the public properties, so IInfoFieldEntity and the other
' interfaces see the same state. WHAT ignores every write once it holds the object-created marker.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.BusinessLogic.Lookups
Imports RnD.Model.EF.Attributes
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.Common.History
<ObjectType(104, 53)> _
<HistoryTable(GetType(RndvSchEvHs))> _
<HistoryDetails(GetType(RndvSchEvIiHsDetails))> _
Public Class RndvSchEvIi
    Inherits BaseEntity
    Implements IEntityWithComment, IEventRules, IInfoFieldEntity, IEntityWithAccessRights, IHasLocalizableValue, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IStatusChangingEntity

    ''' <summary>
    ''' Creates the three child collections so a new, untracked instance can be used at once;
    ''' AccessRights, LanguageView and AttachLanguageEntity all read or add to these collections and
    ''' would throw NullReferenceException on Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        RndvSchEvIiAc = New HashSet(Of RndvSchEvIiAc)()
        RndvSchEvIiLang = New HashSet(Of RndvSchEvIiLang)()
        RndvSchEvIiDc = New HashSet(Of RndvSchEvIiDc)()
    End Sub

    Public Property WHY As String Implements IEntityWithComment.WHY

#Region "IInfoFieldEntity"
    ''' <summary>
    ''' Stored on the related RndvIe, not on this row, so a set changes that RndvIe; both get and
    ''' set throw NullReferenceException if RndvIe is not loaded.
    ''' </summary>
    Public Property LOOK_UP_PTR_IE As Common.Enums.LookUpPtrIE Implements IInfoFieldEntity.LOOK_UP_PTR_IE
        Get
            Return Me.RndvIe.LOOK_UP_PTR_IE
        End Get
        Set(value As Common.Enums.LookUpPtrIE)
            Me.RndvIe.LOOK_UP_PTR_IE = value
        End Set
    End Property

    ''' <summary>
    ''' The IInfoFieldEntity members below forward to the public properties of the same meaning, so
    ''' interface callers and direct callers share one set of backing values.
    ''' </summary>
    Private Property IInfoFieldEntity_II_SHORT_DESC As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            Return Me.II_SHORT_DESC
        End Get
        Set(value As String)
            Me.II_SHORT_DESC = value
        End Set
    End Property

    ''' <summary>
    ''' POS_X is nullable but the interface type is not; .Value throws InvalidOperationException
    ''' when the column is Nothing, and POS_Y, DSP_LEN and DSP_ROWS behave the same way.
    ''' </summary>
    Private Property IInfoFieldEntity_POS_X As Decimal Implements IInfoFieldEntity.POS_X
        Get
            Return Me.POS_X.Value
        End Get
        Set(value As Decimal)
            Me.POS_X = value
        End Set
    End Property

    Private Property IInfoFieldEntity_POS_Y As Decimal Implements IInfoFieldEntity.POS_Y
        Get
            Return Me.POS_Y.Value
        End Get
        Set(value As Decimal)
            Me.POS_Y = value
        End Set
    End Property

    Private Property IInfoFieldEntity_LOG_HS As Common.Enums.NullableBool
        Get
            Return Me.LOG_HS
        End Get
        Set(value As Common.Enums.NullableBool)
            Me.LOG_HS = value
        End Set
    End Property

    Private Property IInfoFieldEntity_IS_PROTECTED As Common.Enums.ThreeState
        Get
            Return Me.IS_PROTECTED
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.IS_PROTECTED = value
        End Set
    End Property

    Private Property IInfoFieldEntity_HIDDEN As Common.Enums.ThreeState
        Get
            Return Me.HIDDEN
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.HIDDEN = value
        End Set
    End Property

    ''' <summary>
    ''' The interface's IIVALUE maps to VALUE, which goes through the language-delegate logic rather
    ''' than straight to a column.
    ''' </summary>
    Private Property IInfoFieldEntity_IIVALUE As String Implements IInfoFieldEntity.IIVALUE
        Get
            Return Me.VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    Private Property IInfoFieldEntity_II_CLASS As String Implements IInfoFieldEntity.II_CLASS
        Get
            Return Me.II_CLASS
        End Get
        Set(value As String)
            Me.II_CLASS = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_LEN As Decimal Implements IInfoFieldEntity.DSP_LEN
        Get
            Return Me.DSP_LEN.Value
        End Get
        Set(value As Decimal)
            Me.DSP_LEN = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_ROWS As Decimal Implements IInfoFieldEntity.DSP_ROWS
        Get
            Return Me.DSP_ROWS.Value
        End Get
        Set(value As Decimal)
            Me.DSP_ROWS = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_TITLE As String Implements IInfoFieldEntity.DSP_TITLE
        Get
            Return Me.DSP_TITLE
        End Get
        Set(value As String)
            Me.DSP_TITLE = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_TP As Common.Enums.DisplayType
        Get
            Return Me.DSP_TP
        End Get
        Set(value As Common.Enums.DisplayType)
            Me.DSP_TP = value
        End Set
    End Property

    Private Property IInfoFieldEntity_MANDATORY As Common.Enums.ThreeState
        Get
            Return Me.MANDATORY
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.MANDATORY = value
        End Set
    End Property

    Private Property IInfoFieldEntity_IIVALUEF As Double? Implements IInfoFieldEntity.IIVALUEF
        Get
            Return Me.IIVALUEF
        End Get
        Set(value As Double?)
            Me.IIVALUEF = value
        End Set
    End Property

    Private Property IInfoFieldEntity_II As Decimal Implements IInfoFieldEntity.II
        Get
            Return Me.II
        End Get
        Set(value As Decimal)
            Me.II = value
        End Set
    End Property

    Private Property IInfoFieldEntity_IE_VERSION As Decimal? Implements IInfoFieldEntity.IE_VERSION
        Get
            Return Me.IE_VERSION
        End Get
        Set(value As Decimal?)
            Me.IE_VERSION = value
        End Set
    End Property

    Private Property IInfoFieldEntity_IC As Decimal Implements IInfoFieldEntity.IC
        Get
            Return Me.IC
        End Get
        Set(value As Decimal)
            Me.IC = value
        End Set
    End Property
    ''' <summary>
    ''' Maps the interface's AccessRight onto AR, which is itself held as text in AR_STR.
    ''' </summary>
    Private Property AccessRight As Common.Enums.AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return Me.AR
        End Get
        Set(value As Common.Enums.AccessRight)
            Me.AR = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new list on every call, so adding to or removing from the result does not change
    ''' RndvSchEvIiAc.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvSchEvIiAc.Cast(Of IAccessRightEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' RndvIe is the parent language entity whose language rows supply the counterpart values named
    ''' in LocalizablePropertyNameMapping.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvIe
        End Get
    End Property
    ''' <summary>
    ''' GetOrAdd is keyed by the runtime type name, so the first call stores this mapping and later
    ''' calls return the stored one; the argument dictionary is still built on each call. It pairs
    ''' each localizable property of RndvSchEvIiLang with its RndvIeLang counterpart, e.g. IIVALUE
    ''' with IEVALUE. A derived runtime type, such as an EF proxy, gets its own cache entry under
    ''' its own name.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return RnD.Common.MetaData.LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From {
                {GetType(RndvSchEvIiLang).GetProperty("II_SHORT_DESC"), GetType(RndvIeLang).GetProperty("SHORT_DESC")},
                {GetType(RndvSchEvIiLang).GetProperty("DSP_TITLE"), GetType(RndvIeLang).GetProperty("DSP_TITLE")},
                {GetType(RndvSchEvIiLang).GetProperty("IIVALUE"), GetType(RndvIeLang).GetProperty("IEVALUE")}
            })
        End Get
    End Property
	
    ''' <summary>
    ''' Without a language delegate the getter reads the stored column (II_SHORT_DESC_MAIN); with
    ''' one it reads II_SHORT_DESC_COMPUTED. The setter first turns whitespace into Nothing. With a
    ''' delegate it sends the value to the delegate, along with this property's PropertyInfo taken
    ''' from LanguageMetadataCache; without one it writes _MAIN. In both cases it then writes
    ''' _COMPUTED, so a read after a write returns the new value. Example: setting "  " stores
    ''' Nothing. Single throws if the cache does not hold exactly one "II_SHORT_DESC" entry for
    ''' "RndvSchEvIi".
    ''' </summary>
    <IgnoreTrack()>
    Public Property II_SHORT_DESC As String
        Get
            If AddLanguageInstanceDelegate Is Nothing Then
                Return II_SHORT_DESC_MAIN
            Else
                Return II_SHORT_DESC_COMPUTED
            End If
        End Get
        Set(value As String)
            'HACK: convert whitespaces to null for Oracle
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Not (AddLanguageInstanceDelegate Is Nothing) Then
                AddLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSchEvIi").Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
            Else
                II_SHORT_DESC_MAIN = value
            End If

            II_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' The initializer runs during construction, before EF has loaded any value. The
    ''' IIVALUE_COMPUTED setter and the VALUE setter then keep this field current, and it is what
    ''' VALUE reads in delegate mode.
    ''' </summary>
    Private Property IIVALUE_COMPUTED_TEMP As String = IIVALUE_COMPUTED
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ' The IIVALUE column under its own name; VALUE reads and writes it.
    Public Property IIVALUE As String
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
	''' <summary>
	''' Follows the same get/set rules as II_SHORT_DESC, but uses IIVALUE_MAIN and
	''' IIVALUE_COMPUTED_TEMP as storage. The delegate receives the metadata entry named "IIVALUE",
	''' not "VALUE", and CanBeOverriden names IEVALUE as the counterpart.
	''' </summary>
	<CanBeOverriden("IEVALUE")> 
	<IgnoreTrack()>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            If AddLanguageInstanceDelegate Is Nothing Then
                Return IIVALUE_MAIN
            Else
                Return Me.IIVALUE_COMPUTED_TEMP
            End If
        End Get
        Set(value As String)
            'HACK: convert whitespaces to null for Oracle
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Not (AddLanguageInstanceDelegate Is Nothing) Then
                AddLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSchEvIi").Single(Function(x) x.Name = "IIVALUE"), value, Me)
            Else
                IIVALUE_MAIN = value
            End If

            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

	''' <summary>
	''' Follows the same pattern with DSP_TITLE_MAIN and DSP_TITLE_COMPUTED, and looks up the
	''' metadata entry "DSP_TITLE"; CanBeOverriden names DSP_TITLE as the counterpart.
	''' </summary>
	<CanBeOverriden("DSP_TITLE")> 
	<IgnoreTrack()>
    Public Property DSP_TITLE As String
        Get
            If AddLanguageInstanceDelegate Is Nothing Then
                Return DSP_TITLE_MAIN
            Else
                Return Me.DSP_TITLE_COMPUTED
            End If
        End Get
        Set(value As String)
            'HACK: convert whitespaces to null for Oracle
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If Not (AddLanguageInstanceDelegate Is Nothing) Then
                AddLanguageInstanceDelegate.Invoke(RnD.Common.MetaData.LanguageMetadataCache.LocalizableProperties("RndvSchEvIi").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If

            DSP_TITLE_COMPUTED = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike LOOK_UP_PTR_IE, this returns String.Empty instead of throwing when RndvIe is not
    ''' loaded.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            Return If(Me.RndvIe IsNot Nothing, Me.RndvIe.FORMAT, String.Empty)
        End Get
    End Property

	''' <summary>
	''' This delegate switches the three localizable properties between column storage (Nothing) and
	''' language-instance storage (set); IgnoreSerialization leaves it out of serialized output.
	''' </summary>
	<IgnoreSerialization()>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a fresh list each call; to add a language row, use AttachLanguageEntity instead of
    ''' adding to this list.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvSchEvIiLang.Cast(Of ILanguageEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored. Any other argument is converted to RndvSchEvIiLang when added, so an
    ''' ILanguageEntity of another type fails at runtime, and the HashSet skips an instance that is
    ''' already present.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If (aLangEntity IsNot Nothing) Then
            RndvSchEvIiLang.Add(aLangEntity)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The EntityKey ordinals here are 2, 3, 4 and 6; SCH and II carry no EntityKey attribute.
    ''' </summary>
    Public Property SCH As Decimal

    <EntityKey(2)>
    Public Property EV As Decimal

    <EntityKey(3)>
    Public Property IC As Decimal

    <EntityKey(4)>
    Public Property ICNODE As Decimal

    Public Property II As Decimal

    <EntityKey(6)>
    Public Property IINODE As Decimal

    ''' <summary>
    ''' The Obsolete _COMPUTED/_MAIN pairs are the storage behind the localizable properties; their
    ''' setters are Protected, so outside code changes them only through II_SHORT_DESC, VALUE or
    ''' DSP_TITLE.
    ''' </summary>
    Private _II_SHORT_DESC_COMPUTED As String
    <Obsolete>
    Public Property II_SHORT_DESC_COMPUTED As String
        Get
            Return _II_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _II_SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property II_SHORT_DESC_MAIN As String
        Get
            Return _II_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_MAIN = value
        End Set
    End Property

    Public Property IE_VERSION As Decimal?

    Private _IIVALUE_COMPUTED As String
    <Obsolete>
    Public Property IIVALUE_COMPUTED As String
        Get
            Return _IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            ' The setter also copies the value into IIVALUE_COMPUTED_TEMP, which is what VALUE
            ' returns when a language delegate is present.
            _IIVALUE_COMPUTED = value
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _IIVALUE_MAIN As String
    <Obsolete>
    Public Property IIVALUE_MAIN As String
        Get
            Return _IIVALUE_MAIN
        End Get
        Protected Set(value As String)
            _IIVALUE_MAIN = value
        End Set
    End Property

    Public Property IIVALUEF As Double?

    Public Property POS_X As Decimal?

    Public Property POS_Y As Decimal?

    ''' <summary>
    ''' Each *_STR property holds the raw column text, and the enum property beside it converts that
    ''' text on every read and write. Change the text only through the enum property, so the stored
    ''' text stays a value GetDescription produces.
    ''' </summary>
    Private _IS_PROTECTED_STR As String
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Reads pass the stored text through EdmFunctions.ConvertThreeState; writes store
    ''' value.GetDescription() in IS_PROTECTED_STR, so a value round-trips only if its description
    ''' converts back to it.
    ''' </summary>
    Public Property IS_PROTECTED As Common.Enums.ThreeState Implements IInfoFieldEntity.IS_PROTECTED
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertThreeState(Me.IS_PROTECTED_STR)
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _MANDATORY_STR As String
    <Obsolete>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same text-to-ThreeState conversion as IS_PROTECTED, stored in MANDATORY_STR.
    ''' </summary>
    Public Property MANDATORY As Common.Enums.ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertThreeState(Me.MANDATORY_STR)
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.MANDATORY_STR = value.GetDescription()
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same text-to-ThreeState conversion, stored in HIDDEN_STR.
    ''' </summary>
    Public Property HIDDEN As Common.Enums.ThreeState Implements IInfoFieldEntity.HIDDEN
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertThreeState(Me.HIDDEN_STR)
        End Get
        Set(value As Common.Enums.ThreeState)
            Me.HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DSP_TITLE_MAIN As String
    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Public Property DSP_LEN As Decimal?

    Private _DSP_TP_STR As String
    <Obsolete>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Converted through ConvertDisplayType; the enum's description text is what ends up in
    ''' DSP_TP_STR.
    ''' </summary>
    Public Property DSP_TP As Common.Enums.DisplayType Implements IInfoFieldEntity.DSP_TP
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertDisplayType(Me.DSP_TP_STR)
        End Get
        Set(value As Common.Enums.DisplayType)
            Me.DSP_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property DSP_ROWS As Decimal?

    Public Property II_CLASS As String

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
    ''' LOG_HS and ACTIVE both use the NullableBool conversion, each stored in its own text column.
    ''' </summary>
    Public Property LOG_HS As Common.Enums.NullableBool Implements IInfoFieldEntity.LOG_HS
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            Me.LOG_HS_STR = value.GetDescription()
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
    ''' Converted through ConvertAllowModify, with the description text kept in ALLOW_MODIFY_STR for
    ''' IEntityWithLifecycle.
    ''' </summary>
    Public Property ALLOW_MODIFY As Common.Enums.AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
        Set(value As Common.Enums.AllowModify)
            Me.ALLOW_MODIFY_STR = value.GetDescription()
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
    ''' Implements IDeactivatableEntity.ACTIVE, so code that deactivates through that interface
    ''' writes ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As Common.Enums.NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            Me.ACTIVE_STR = value.GetDescription()
        End Set
    End Property
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Private _COMMENT_REQUIRED_STR As String
    <Obsolete>
    Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' COMMENT_REQUIRED implements no interface member and is reached only through this class.
    ''' </summary>
    Public Property COMMENT_REQUIRED As Common.Enums.NullableBool
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertNullableBool(Me.COMMENT_REQUIRED_STR)
        End Get
        Set(value As Common.Enums.NullableBool)
            Me.COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property

    Public Property CALC_FORMULA As String

    Public Property IDENTIFIER As String

    Public Property RADIO_BUTTON_GROUP As String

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
    ''' Reached directly or through the private IEntityWithAccessRights.AccessRight wrapper; both
    ''' paths store into AR_STR.
    ''' </summary>
    Public Property AR As Common.Enums.AccessRight
        Get
            Return Model.EF.Enums.EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As Common.Enums.AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    ''' <summary>
    ''' The list is created on first access and the same instance is returned afterwards, so entries
    ''' callers append stay for the life of this entity object.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)()
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    ''' <summary>
    ''' Example: once WHAT is set to the description of What.ObjectCreated, a later assignment of
    ''' any other text leaves that description in place.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.ObjectCreated, every later assignment is
            ' ignored.
            If mWHAT <> EnumExtensions.GetDescription(Common.Enums.What.ObjectCreated) Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String _
        Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' History is on by default; set EnableHistory to False to turn it off for this instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' This entity is its own auditable entity, so IHasAuditableEntity callers write audit fields
    ''' onto this row.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Every navigation property is Overridable, so EF can create proxy subclasses for lazy
    ''' loading; these attributes mark the access-right collection and the configuration parent.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvSchEvIiAc As ICollection(Of RndvSchEvIiAc)
    <ConfigurationalObject>
    Public Overridable Property RndvIe As RndvIe
    Public Overridable Property RndvSchEvIiLang As ICollection(Of RndvSchEvIiLang)
    Public Overridable Property RndvSchEvIc As RndvSchEvIc
    Public Overridable Property RndvSchEv As RndvSchEv
    Public Overridable Property RndvSchEvIiDc As ICollection(Of RndvSchEvIiDc)


#Region "ToString function"

    ''' <summary>
    ''' The text comes entirely from RnDConnection.GetStringFunction, which receives this whole
    ''' entity.
    ''' </summary>
    Public Overrides Function ToString() As String
		Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region

End Class

' Represents one info field placed on a worksheet as a persisted entity. Flag-like values are
' stored as text columns (the *_STR properties) and exposed as enums converted through
' EdmFunctions. The three localizable texts (VALUE, II_SHORT_DESC, DSP_TITLE) switch on
' UpdateLanguageInstanceDelegate: when it is set, writes go to the language delegate and reads
' come from the computed copies; otherwise the *_MAIN columns are used. Much of the interface
' surface either forwards to this row's own columns or reaches through the RndvIe navigation, so
' that parent must be loaded for those members. The constructor prepares the child collections,
' and WHAT keeps the first "Add" action it receives.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Classes
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Enums

<ObjectType(ObjectType.WorksheetInfoField, 82)>
<HistoryTable(GetType(RndvWsIcHs))>
<HistoryDetails(GetType(RndvWsIiHsDetails))>
Public Class RndvWsIi
    Inherits BaseEntity
    Implements IEntityWithComment, IEventRules, IInfoFieldEntity, IUiSynchronizable, IEntityWithAccessRights
    Implements IHasLocalizableValue, IHasOverridableLanguageEntity, IHasParentLanguageEntity
    Implements IEntityWithLifecycle
    Implements IAuditable, IHasAuditableEntity, IDeactivatableEntity
    Implements IStatusChangingEntity, IFilterableEntity
    Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvWsIiSpreadSheet)

    Public Sub New()
        ' The backing field is still Nothing here, so this starts the working value at Nothing;
        ' later loads keep the two in step through the IIVALUE_COMPUTED setter.
        IIVALUE_COMPUTED_TEMP = IIVALUE_COMPUTED
        ' Left unset on purpose; the LifeCycleEvaluationPath getter creates the list on first
        ' read.
        mLifeCycleEvaluationPath = Nothing
        ' New instances take part in history by default; callers may switch this off per instance.
        Me.EnableHistory = True

        ' Child collections start empty so a new entity can take children without null checks, for
        ' example AttachLanguageEntity adding to RndvWsIiLang or the LINQ casts in AccessRights
        ' and LanguageView.
        Me.RndvWsIiAc = New HashSet(Of RndvWsIiAc)()
        Me.RndvWsIiLang = New HashSet(Of RndvWsIiLang)()
        SpreadSheet = New HashSet(Of RndvWsIiSpreadSheet)()
        Me.RndvWsIiDc = New HashSet(Of RndvWsIiDc)()
    End Sub

    ''' <summary>
    ''' Free-text comment exposed through IEntityWithComment.
    ''' </summary>
    Public Property WHY As String Implements IEntityWithComment.WHY

#Region "implements IFilterableEntity"
    ''' <summary>
    ''' Filtering rules see the parent RndvIe as the configuring entity; this is Nothing while that
    ''' navigation is not loaded.
    ''' </summary>
    Private ReadOnly Property ICfilterableEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvIe
        End Get
    End Property

    ''' <summary>
    ''' No column of its own: both get and set go through RndvIe, so RndvIe must be non-null, and a
    ''' write changes the RndvIe object rather than this row.
    ''' </summary>
    Public Property LOOK_UP_PTR_IE As LookUpPtrIE Implements IInfoFieldEntity.LOOK_UP_PTR_IE
        Get
            Return RndvIe.LOOK_UP_PTR_IE
        End Get
        Set(value As LookUpPtrIE)
            RndvIe.LOOK_UP_PTR_IE = value
        End Set
    End Property
#End Region

#Region "implements IInfoFieldEntity"
    ''' <summary>
    ''' The private explicit implementations in this region only forward to the public properties of
    ''' the same meaning, so code using IInfoFieldEntity and code using the class read and write the
    ''' same storage.
    ''' </summary>
    Private Property IC_VERSION As Decimal? Implements IInfoFieldEntity.IE_VERSION
        Get
            Return IE_VERSION
        End Get
        Set(value As Decimal?)
            IE_VERSION = value
        End Set
    End Property

    Private Property IInfoFieldEntity_POS_X As Decimal Implements IInfoFieldEntity.POS_X
        Get
            Return POS_X
        End Get
        Set(value As Decimal)
            POS_X = value
        End Set
    End Property

    Private Property IInfoFieldEntity_POS_Y As Decimal Implements IInfoFieldEntity.POS_Y
        Get
            Return POS_Y
        End Get
        Set(value As Decimal)
            POS_Y = value
        End Set
    End Property

    Private Property IInfoFieldEntity_LOG_HS As NullableBool Implements IInfoFieldEntity.LOG_HS
        Get
            Return LOG_HS
        End Get
        Set(value As NullableBool)
            LOG_HS = value
        End Set
    End Property

    Private Property IInfoFieldEntity_IS_PROTECTED As ThreeState Implements IInfoFieldEntity.IS_PROTECTED
        Get
            Return IS_PROTECTED
        End Get
        Set(value As ThreeState)
            IS_PROTECTED = value
        End Set
    End Property

    Private Property IInfoFieldEntity_HIDDEN As ThreeState Implements IInfoFieldEntity.HIDDEN
        Get
            Return HIDDEN
        End Get
        Set(value As ThreeState)
            HIDDEN = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours this is public and forwards to VALUE, so interface writes also go
    ''' through the language routing and whitespace normalisation of VALUE.
    ''' </summary>
    Public Property IIVALUE As String Implements IInfoFieldEntity.IIVALUE
        Get
            Return VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property

    Private Property IInfoFieldEntity_IC As Decimal Implements IInfoFieldEntity.IC
        Get
            Return IC
        End Get
        Set(value As Decimal)
            IC = value
        End Set
    End Property

    Private Property IInfoFieldEntity_MANDATORY As ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            Return MANDATORY
        End Get
        Set(value As ThreeState)
            MANDATORY = value
        End Set
    End Property

    Private Property IInfoFieldEntity_II As Decimal Implements IInfoFieldEntity.II
        Get
            Return II
        End Get
        Set(value As Decimal)
            II = value
        End Set
    End Property

    Private Property IInfoFieldEntity_II_CLASS As String Implements IInfoFieldEntity.II_CLASS
        Get
            Return II_CLASS
        End Get
        Set(value As String)
            II_CLASS = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_LEN As Decimal Implements IInfoFieldEntity.DSP_LEN
        Get
            Return DSP_LEN
        End Get
        Set(value As Decimal)
            DSP_LEN = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_ROWS As Decimal Implements IInfoFieldEntity.DSP_ROWS
        Get
            Return DSP_ROWS
        End Get
        Set(value As Decimal)
            DSP_ROWS = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_TITLE As String Implements IInfoFieldEntity.DSP_TITLE
        Get
            Return DSP_TITLE
        End Get
        Set(value As String)
            DSP_TITLE = value
        End Set
    End Property

    Private Property IInfoFieldEntity_DSP_TP As DisplayType Implements IInfoFieldEntity.DSP_TP
        Get
            Return DSP_TP
        End Get
        Set(value As DisplayType)
            DSP_TP = value
        End Set
    End Property

    Private Property IInfoFieldEntity_II_SHORT_DESC As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            Return II_SHORT_DESC
        End Get
        Set(value As String)
            II_SHORT_DESC = value
        End Set
    End Property

    Private Property IInfoFieldEntity_IIVALUEF As Double? Implements IInfoFieldEntity.IIVALUEF
        Get
            Return IIVALUEF
        End Get
        Set(value As Double?)
            IIVALUEF = value
        End Set
    End Property

#End Region

#Region "implements IEntityWithAccessRights"
    ''' <summary>
    ''' Forwards to AR, which is itself persisted as the text in AR_STR.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' ToList returns a new list, so adding to the result does not change RndvWsIiAc.
            Return RndvWsIiAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property
#End Region

#Region "Implements IHasParentLanguageEntity"
    ''' <summary>
    ''' Language fallback for this field comes from the parent RndvIe.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvIe
        End Get
    End Property

#End Region

#Region "implements IHasLocalizableValue"
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Cached per runtime type name. Each pair maps a property of RndvWsIiLang to the
            ' matching property of RndvIeLang: II_SHORT_DESC to SHORT_DESC, and DSP_TITLE to
            ' DSP_TITLE. The dictionary argument is built on every access.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name,
                                                                                New Dictionary(Of System.Reflection.PropertyInfo, System.Reflection.PropertyInfo) From {
                                                                                    {GetType(RndvWsIiLang).GetProperty("II_SHORT_DESC"), GetType(RndvIeLang).GetProperty("SHORT_DESC")},
                                                                                    {GetType(RndvWsIiLang).GetProperty("DSP_TITLE"), GetType(RndvIeLang).GetProperty("DSP_TITLE")}
                                                                                    }
                                                                             )
        End Get
    End Property
#End Region

#Region "implements IHasOverridableLanguageEntity"
    ''' <summary>
    ''' With a language delegate attached, reads return the computed copy; without one they return
    ''' the stored main column.
    ''' </summary>
    <IgnoreTrack()>
    Public Property II_SHORT_DESC As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return II_SHORT_DESC_COMPUTED
            Else
                Return II_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so "   " and Nothing behave the same afterwards.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Language mode: the delegate gets the metadata entry named II_SHORT_DESC, the
                ' value and this entity, and the main column is left untouched. Single throws if
                ' that name is missing or appears more than once in the cached list.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(GetType(RndvWsIi).Name).Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
            Else
                II_SHORT_DESC_MAIN = value
            End If
            ' Set in both branches, so a read after a write in language mode returns the value
            ' just written.
            II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Working copy of the value used by VALUE in language mode. VALUE writes here instead of
    ''' IIVALUE_COMPUTED, so the value exposed through IHasLocalizableValue.Value stays as loaded
    ''' while edits are visible through VALUE.
    ''' </summary>
    Private Property IIVALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' Set from outside this class; nothing here reads it.
    ''' </summary>
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' Same routing as II_SHORT_DESC, but the language-mode read comes from IIVALUE_COMPUTED_TEMP.
    ''' </summary>
    <CanBeOverriden("IEVALUE")>
    <IgnoreTrack()>
    Public Property VALUE As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return IIVALUE_COMPUTED_TEMP
            Else
                Return IIVALUE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata lookup uses the name IIVALUE, not VALUE, so the cached property
                ' list must contain an entry with that exact name.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(GetType(RndvWsIi).Name).Single(Function(x) x.Name = "IIVALUE"), value, Me)
            Else
                IIVALUE_MAIN = value
            End If
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Same routing as II_SHORT_DESC, using DSP_TITLE_COMPUTED and DSP_TITLE_MAIN; DSP_TITLE is
    ''' also one of the pairs in LocalizablePropertyNameMapping.
    ''' </summary>
    <CanBeOverriden("DSP_TITLE")>
    <IgnoreTrack()>
    Public Property DSP_TITLE As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(GetType(RndvWsIi).Name).Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If
            DSP_TITLE_COMPUTED = value
        End Set
    End Property
#End Region

#Region "implements IEntityWithFormat"
    ''' <summary>
    ''' Format belongs to the parent RndvIe; an empty string is returned when that navigation is not
    ''' loaded.
    ''' </summary>
    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            If RndvIe IsNot Nothing Then
                Return RndvIe.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property
#End Region

#Region "implements IHasLanguageEntity"
    ''' <summary>
    ''' Holds the delegate behind UpdateLanguageInstanceDelegate. Whether it is Nothing decides
    ''' whether the three localizable properties work in language mode or main-column mode.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' Kept out of serialization, so a deserialised copy starts in main-column mode until a
    ''' delegate is assigned again.
    ''' </summary>
    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return Me._AddLanguageInstanceDelegate
        End Get
        Set(value As AddLanguageInstance)
            Me._AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list, so additions to it are not kept; use AttachLanguageEntity to add a
    ''' language row.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvWsIiLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. Any other argument that is not an RndvWsIiLang makes CType throw
        ' InvalidCastException.
        If aLangEntity Is Nothing Then Exit Sub

        Me.RndvWsIiLang.Add(CType(aLangEntity, RndvWsIiLang))
    End Sub
#End Region

#Region "(copied properties and properties to be replaced in late phases)"

    ''' <summary>
    ''' Composite key in the order WS, IC, ICNODE, II, IINODE (positions 1, 2, 3, 4 and 7).
    ''' </summary>
    <EntityKey(1)>
    Public Property WS As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property II As Decimal

    Private _II_SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The raw columns marked Obsolete have Protected setters: code in this class writes them, and
    ''' other code goes through the typed or localizable wrappers.
    ''' </summary>
    <Obsolete()>
    Public Property II_SHORT_DESC_COMPUTED As String
        Get
            Return _II_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _II_SHORT_DESC_MAIN As String
    <Obsolete()>
    Public Property II_SHORT_DESC_MAIN As String
        Get
            Return _II_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_MAIN = value
        End Set
    End Property

    <EntityKey(7)>
    Public Property IINODE As Decimal
    Public Property IE_VERSION As Decimal?

    Private _IIVALUE_COMPUTED As String
    ''' <summary>
    ''' Besides exposing the localizable value, its setter copies each assigned value into
    ''' IIVALUE_COMPUTED_TEMP, so VALUE returns a freshly loaded value in language mode.
    ''' </summary>
    <Obsolete()>
    Public Property IIVALUE_COMPUTED As String Implements IHasLocalizableValue.Value
        Get
            Return _IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IIVALUE_COMPUTED = value

            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _IIVALUE_MAIN As String
    <Obsolete()>
    Public Property IIVALUE_MAIN As String
        Get
            Return _IIVALUE_MAIN
        End Get
        Protected Set(value As String)
            _IIVALUE_MAIN = value
        End Set
    End Property

    Public Property POS_X As Decimal
    Public Property POS_Y As Decimal

    Private _IS_PROTECTED_STR As String
    <Obsolete()>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property
    ''' <summary>
    ''' The enum is held as text: the setter stores the enum's GetDescription text in
    ''' IS_PROTECTED_STR, and the getter parses that text back with ConvertThreeState. A round trip
    ''' only works while the two agree.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    Private _MANDATORY_STR As String
    <Obsolete()>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same text-backed pattern as IS_PROTECTED, stored in MANDATORY_STR.
    ''' </summary>
    Public Property MANDATORY As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription()
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete()>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Same text-backed pattern, stored in HIDDEN_STR.
    ''' </summary>
    Public Property HIDDEN As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete()>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DSP_TITLE_MAIN As String
    <Obsolete()>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Public Property DSP_LEN As Decimal

    Private _DSP_TP_STR As String
    <Obsolete()>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Display type is stored as description text in DSP_TP_STR and parsed with ConvertDisplayType.
    ''' </summary>
    Public Property DSP_TP As DisplayType
        Get
            Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription()
        End Set
    End Property

    Public Property DSP_ROWS As Decimal
    Public Property II_CLASS As String

    Private _LOG_HS_STR As String
    <Obsolete()>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as text in LOG_HS_STR through ConvertNullableBool and GetDescription.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete()>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Lifecycle modify permission, stored as text in ALLOW_MODIFY_STR.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete()>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Deactivation flag for IDeactivatableEntity, stored as text in ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    ''' <summary>
    ''' Lifecycle identifiers taken from IEntityWithLifecycle; they are nullable because not every
    ''' row belongs to a lifecycle.
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property IIVALUEF As Double?
    Public Property CALC_FORMULA As String
    Public Property IDENTIFIER As String
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Private _AR_STR As String
    <Obsolete()> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Typed access right over AR_STR; IEntityWithAccessRights.AccessRight reads and writes through
    ''' here.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
        Set(value As AccessRight)
            Me.AR_STR = value.GetDescription()
        End Set
    End Property

    Private _COMMENT_REQUIRED_STR As String
    <Obsolete()> Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Whether a comment is required, stored as text in COMMENT_REQUIRED_STR.
    ''' </summary>
    Public Property COMMENT_REQUIRED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(Me.COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            Me.COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property
    Public Property RADIO_BUTTON_GROUP As String

#End Region

#Region "IEgroup related properties"

    ''' <summary>
    ''' Backing list for LifeCycleEvaluationPath; it stays Nothing until first read.
    ''' </summary>
    Dim mLifeCycleEvaluationPath As List(Of Decimal?)
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created lazily and then reused, so callers that append to the returned list build
            ' one path shared across reads.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    ''' <summary>
    ''' Stores the audit action behind WHAT.
    ''' </summary>
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once the stored action equals the description of What.Add, later writes are ignored.
            ' For example, writing Add and then an update action leaves Add, so a row added and
            ' edited in one pass is still audited as an addition.
            If mWHAT <> Global.RnD.Common.Enums.What.Add.GetDescription() Then
                mWHAT = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Audit fields taken from IAuditable; they are plain storage with no logic here.
    ''' </summary>
    Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "Implements IAuditable"
    ''' <summary>
    ''' Turned on by the constructor.
    ''' </summary>
    Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    ''' <summary>
    ''' The entity acts as its own auditable record.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#End Region

#Region "Navigation properties"
    ''' <summary>
    ''' Parent definition of this field. LOOK_UP_PTR_IE, Format, ParentView and the filterable
    ''' configurational entity all read through it.
    ''' </summary>
    <ConfigurationalObject()>
    Public Overridable Property RndvIe As RndvIe

    ''' <summary>
    ''' Access-right rows; AccessRights exposes them as IAccessRightEntity.
    ''' </summary>
    <AccessRightObject()>
    Public Overridable Property RndvWsIiAc As ICollection(Of RndvWsIiAc)

    Public Overridable Property RndvWsIc As RndvWsIc

    ''' <summary>
    ''' Language rows for this field; LanguageView and AttachLanguageEntity work on this collection.
    ''' </summary>
    Public Overridable Property RndvWsIiLang As ICollection(Of RndvWsIiLang)

    Public Overridable Property RndvWs As RndvWs

    ''' <summary>
    ''' Backing field for SpreadSheet, which the constructor fills with an empty set.
    ''' </summary>
    Private _RndvWsIiSpreadSheet As ICollection(Of RndvWsIiSpreadSheet)
    Public Overridable Property SpreadSheet As ICollection(Of RndvWsIiSpreadSheet) Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvWsIiSpreadSheet).SpreadSheet
        Get
            Return _RndvWsIiSpreadSheet
        End Get
        Set(value As ICollection(Of RndvWsIiSpreadSheet))
            _RndvWsIiSpreadSheet = value
        End Set
    End Property

    Public Overridable Property RndvWsIiDc As ICollection(Of RndvWsIiDc)
#End Region

#Region "Compatibility layer"
    ''' <summary>
    ''' The text form is produced by RnDConnection.GetStringFunction rather than by this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

#End Region
End Class

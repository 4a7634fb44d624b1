' Holds one info-field row of a plate as an entity and exposes it to the common framework through
' many interfaces. Enum-like columns such as IS_PROTECTED, HIDDEN, AR and ACTIVE are stored as
' strings in the *_STR properties. They are converted to enums on every read and back to the enum
' description on every write. Three localizable texts (II_SHORT_DESC, VALUE, DSP_TITLE) change
' behaviour when UpdateLanguageInstanceDelegate is set: without it they read and write the *_MAIN
' columns, and with it writes go through the delegate and reads come from the *_COMPUTED values.
' The filter configuration, the language parent and LOOK_UP_PTR_IE are served by the related
' RndvIe object, so it must be loaded before those members are used.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
''' <summary>
''' This class represents the data model class for Action Object Instance
''' </summary>
<ObjectType(ObjectType.PlateInfoField, 35)>
<HistoryTable(GetType(RndvPlIcHs))>
<HistoryDetails(GetType(RndvPlIiHsDetails))>
Public Class RndvPlIi
    Inherits BaseEntity
    Implements IEntityWithComment
    Implements IEventRules
    Implements IFilterableEntity
    Implements IInfoFieldEntity
    Implements IEntityWithAccessRights
    Implements IHasLocalizableValue
    Implements IHasOverridableLanguageEntity
    Implements IHasParentLanguageEntity
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IDeactivatableEntity
    Implements IStatusChangingEntity
    Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvPlIiSpreadSheet)


    Public Property WHY As String Implements IEntityWithComment.WHY


    ''' <summary>
    ''' Filtering configuration is taken from the parent RndvIe, so this returns Nothing when that
    ''' navigation property is not loaded.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvIe
        End Get
    End Property

    ''' <summary>
    ''' Has no storage of its own: it reads and writes the lookup pointer on the related RndvIe. A
    ''' write therefore changes that shared RndvIe object, and both accessors throw a
    ''' NullReferenceException when RndvIe is Nothing.
    ''' </summary>
    Public Property LOOK_UP_PTR_IE As LookUpPtrIE Implements IInfoFieldEntity.LOOK_UP_PTR_IE
        Get
            Return Me.RndvIe.LOOK_UP_PTR_IE
        End Get
        Set(value As LookUpPtrIE)
            Me.RndvIe.LOOK_UP_PTR_IE = value
        End Set
    End Property

    ''' <summary>
    ''' The private *_Interface properties below expose the public columns through IInfoFieldEntity
    ''' without extra logic. Using them through the interface has the same effect as the public
    ''' property, including the enum conversion and the language routing.
    ''' </summary>
    Private Property II_SHORT_DESC_Interface As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            Return Me.II_SHORT_DESC
        End Get
        Set(value As String)
            Me.II_SHORT_DESC = value
        End Set
    End Property
    Private Property POS_X_Interface As Decimal Implements IInfoFieldEntity.POS_X
        Get
            Return Me.POS_X
        End Get
        Set(value As Decimal)
            Me.POS_X = value
        End Set
    End Property

    Private Property POS_Y_Interface As Decimal Implements IInfoFieldEntity.POS_Y
        Get
            Return Me.POS_Y
        End Get
        Set(value As Decimal)
            Me.POS_Y = value
        End Set
    End Property
    Private Property LOG_HS_Interface As NullableBool Implements IInfoFieldEntity.LOG_HS
        Get
            Return Me.LOG_HS
        End Get
        Set(value As NullableBool)
            Me.LOG_HS = value
        End Set
    End Property
    Private Property IS_PROTECTED_Interface As ThreeState Implements IInfoFieldEntity.IS_PROTECTED
        Get
            Return Me.IS_PROTECTED
        End Get
        Set(value As ThreeState)
            Me.IS_PROTECTED = value
        End Set
    End Property
    Private Property HIDDEN_Interface As ThreeState Implements IInfoFieldEntity.HIDDEN
        Get
            Return Me.HIDDEN
        End Get
        Set(value As ThreeState)
            Me.HIDDEN = value
        End Set
    End Property
    ''' <summary>
    ''' The interface name IIVALUE maps to VALUE, so interface writes also get blank-to-Nothing
    ''' normalisation and delegate routing.
    ''' </summary>
    Private Property IIVALUE_Interface As String Implements IInfoFieldEntity.IIVALUE
        Get
            Return Me.VALUE
        End Get
        Set(value As String)
            Me.VALUE = value
        End Set
    End Property
    Private Property II_CLASS_Interface As String Implements IInfoFieldEntity.II_CLASS
        Get
            Return Me.II_CLASS
        End Get
        Set(value As String)
            Me.II_CLASS = value
        End Set
    End Property
    Private Property DSP_LEN_Interface As Decimal Implements IInfoFieldEntity.DSP_LEN
        Get
            Return Me.DSP_LEN
        End Get
        Set(value As Decimal)
            Me.DSP_LEN = value
        End Set
    End Property
    Private Property DSP_ROWS_Interface As Decimal Implements IInfoFieldEntity.DSP_ROWS
        Get
            Return Me.DSP_ROWS
        End Get
        Set(value As Decimal)
            Me.DSP_ROWS = value
        End Set
    End Property
    Private Property DSP_TITLE_Interface As String Implements IInfoFieldEntity.DSP_TITLE
        Get
            Return Me.DSP_TITLE
        End Get
        Set(value As String)
            Me.DSP_TITLE = value
        End Set
    End Property
    Private Property DSP_TP_Interface As DisplayType Implements IInfoFieldEntity.DSP_TP
        Get
            Return Me.DSP_TP
        End Get
        Set(value As DisplayType)
            Me.DSP_TP = value
        End Set
    End Property
    Private Property MANDATORY_Interface As ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            Return Me.MANDATORY
        End Get
        Set(value As ThreeState)
            Me.MANDATORY = value
        End Set
    End Property
    Private Property IIVALUEF_Interface As Double? Implements IInfoFieldEntity.IIVALUEF
        Get
            Return Me.IIVALUEF
        End Get
        Set(value As Double?)
            Me.IIVALUEF = value
        End Set
    End Property
    Private Property II_Interface As Decimal Implements IInfoFieldEntity.II
        Get
            Return Me.II
        End Get
        Set(value As Decimal)
            Me.II = value
        End Set
    End Property
    Private Property IE_VERSION_Interface As Decimal? Implements IInfoFieldEntity.IE_VERSION
        Get
            Return Me.IE_VERSION
        End Get
        Set(value As Decimal?)
            Me.IE_VERSION = value
        End Set
    End Property
    Private Property IC_Interface As Decimal Implements IInfoFieldEntity.IC
        Get
            Return Me.IC
        End Get
        Set(value As Decimal)
            Me.IC = value
        End Set
    End Property
    ''' <summary>
    ''' The access right is kept in AR, which persists its enum description in AR_STR.
    ''' </summary>
    Private Property AccessRight_Interface As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return Me.AR
        End Get
        Set(value As AccessRight)
            Me.AR = value
        End Set
    End Property
    Private ReadOnly Property AccessRights_Interface As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' ToList returns a new list, so adding to or removing from the result leaves
            ' RndvPlIiAc unchanged.
            Return Me.RndvPlIiAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' The language parent is the same RndvIe that supplies the filter configuration.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvIe
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasOverridableLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Maps the localized properties of RndvPlIiLang to their counterparts on RndvIeLang:
            ' II_SHORT_DESC pairs with SHORT_DESC, and DSP_TITLE with the property of the same
            ' name. The cache key is the runtime type name, so the mapping is looked up by that
            ' name rather than rebuilt per instance.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                {GetType(RndvPlIiLang).GetProperty("II_SHORT_DESC"), GetType(RndvIeLang).GetProperty("SHORT_DESC")},
                {GetType(RndvPlIiLang).GetProperty("DSP_TITLE"), GetType(RndvIeLang).GetProperty("DSP_TITLE")}
            })
        End Get
    End Property

    <IgnoreTrack()>
    Public Property II_SHORT_DESC As String
        Get
            ' While a language delegate is attached the value comes from the computed text, which
            ' the setter keeps current; otherwise it comes from the main column.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return II_SHORT_DESC_COMPUTED
            Else
                Return II_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank input is stored as Nothing, so a title set to "   " reads back as Nothing and
            ' not as spaces.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws if the RndvPlIi metadata has no II_SHORT_DESC entry or has more
                ' than one.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPlIi").Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
            Else
                II_SHORT_DESC_MAIN = value
            End If

            ' The computed text is updated in both branches so that a read made right after a
            ' delegate write returns the new text.
            II_SHORT_DESC_COMPUTED = value
        End Set
    End Property


    ''' <summary>
    ''' Holds the value VALUE returns while a language delegate is attached. It is filled from
    ''' IIVALUE_COMPUTED when the object is created, again whenever IIVALUE_COMPUTED is set, and by
    ''' VALUE's own setter. VALUE therefore never needs to write the persisted computed property.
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
    <CanBeOverriden("IEVALUE")>
    <IgnoreTrack()>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            ' With a delegate attached the temporary copy is returned; without one the main column
            ' is returned.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return IIVALUE_COMPUTED_TEMP
            Else
                Return IIVALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Whitespace-only values become Nothing before either storage path is used.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata entry searched for is IIVALUE, not VALUE, because the localized
                ' column carries the IIVALUE name.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPlIi").Single(Function(x) x.Name = "IIVALUE"), value, Me)
            Else
                IIVALUE_MAIN = value
            End If

            ' Updating only the temporary copy keeps IIVALUE_COMPUTED as it was loaded, while
            ' later reads of VALUE still see the new text.
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <CanBeOverriden("DSP_TITLE")>
    <IgnoreTrack()>
    Public Property DSP_TITLE As String
        Get
            ' Uses the same main/computed switch as II_SHORT_DESC; blanks become Nothing in the
            ' setter, and the delegate receives the DSP_TITLE metadata entry.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvPlIi").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If

            DSP_TITLE_COMPUTED = value
        End Set
    End Property


    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns an empty string rather than Nothing when no RndvIe is loaded, so callers can
            ' use the result without a null check.
            If RndvIe IsNot Nothing Then
                Return RndvIe.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property


    ''' <summary>
    ''' Setting this switches all three localizable properties from the *_MAIN columns to delegate
    ''' writes and computed reads.
    ''' </summary>
    <IgnoreSerialization()>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' A copy, as with the access rights; add language rows through AttachLanguageEntity so
            ' they reach RndvPlIiLang.
            Return RndvPlIiLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored. Any other argument is added to a collection typed to RndvPlIiLang, so at
    ''' run time it must be a RndvPlIiLang or the conversion fails.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvPlIiLang.Add(aLangEntity)
        End If
    End Sub
    ''' <summary>
    ''' The key parts are PL, IC, ICNODE, II and IINODE, ordered by their EntityKey numbers 1, 2, 3,
    ''' 4 and 7.
    ''' </summary>
    <EntityKey(1)>
    Public Property PL As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property II As Decimal

    ''' <summary>
    ''' Each *_COMPUTED and *_MAIN pair has a protected setter, so outside code changes these texts
    ''' only through II_SHORT_DESC, VALUE and DSP_TITLE.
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
    <EntityKey(7)>
    Public Property IINODE As Decimal
    Public Property IE_VERSION As Decimal?

    Private _IIVALUE_COMPUTED As String
    <Obsolete>
    Public Property IIVALUE_COMPUTED As String
        Get
            Return _IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IIVALUE_COMPUTED = value
            ' Keeps the copy that VALUE reads in step whenever the computed value is assigned, for
            ' example when the entity is loaded.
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


    Public Property POS_X As Decimal
    Public Property POS_Y As Decimal

    ''' <summary>
    ''' Each *_STR property holds the stored string, and the enum property next to it converts that
    ''' string on every access. Nothing is cached, so changing the string is seen immediately.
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
    Public Property IS_PROTECTED As ThreeState
        Get
            ' Converts the stored string on every read, so the string remains the only state.
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            ' Stores the enum's description string, which is the form that the conversion on read
            ' accepts.
            IS_PROTECTED_STR = value.GetDescription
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
    ''' Works like IS_PROTECTED: MANDATORY_STR holds the description of a ThreeState value.
    ''' </summary>
    Public Property MANDATORY As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription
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
    Public Property HIDDEN As ThreeState
        Get
            ' Works like IS_PROTECTED: HIDDEN_STR holds the description of a ThreeState value.
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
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
    Public Property DSP_LEN As Decimal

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
    Public Property DSP_TP As DisplayType
        Get
            ' DSP_TP_STR is converted to a DisplayType on every read, and the setter stores the
            ' enum description.
            Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription
        End Set
    End Property
    Public Property DSP_ROWS As Decimal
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

    Public Property LOG_HS As NullableBool
        Get
            ' LOG_HS_STR holds the description of a NullableBool value and is converted on every
            ' read.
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

    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' This is the lifecycle member of the entity; reads and writes go through
            ' ALLOW_MODIFY_STR in the same description form as the other enum columns.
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

    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            ' Deactivation state is kept in ACTIVE_STR as a NullableBool description.
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' LC, LC_VERSION and SS are the lifecycle values that IEntityWithLifecycle exposes directly,
    ''' without conversion.
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property IIVALUEF As Double?
    Public Property CALC_FORMULA As String
    Public Property IDENTIFIER As String

    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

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
    Public Property AR As AccessRight
        Get
            ' Converts AR_STR to an AccessRight on every read; this is also the value behind
            ' IEntityWithAccessRights.AccessRight.
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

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

    Public Property COMMENT_REQUIRED As NullableBool
        Get
            ' COMMENT_REQUIRED_STR holds the description of a NullableBool value.
            Return EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription
        End Set
    End Property
    Public Property RADIO_BUTTON_GROUP As String

    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first access and the same instance is returned afterwards, so
            ' callers can append to it and never receive Nothing.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the Deleted description, later assignments are ignored. For example,
            ' setting it to Deleted and then to any other value leaves Deleted in place.
            If mWHAT <> Global.RnD.Common.Enums.What.Deleted.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION() As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ() As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ() As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History recording is on by default for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity is its own audit target, so audit fields are read from this object itself.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Creates every navigation collection so that Add works on a new entity before anything has
    ''' been loaded.
    ''' </summary>
    Public Sub New()
        RndvPlIiAc = New HashSet(Of RndvPlIiAc)
        RndvPlIiLang = New HashSet(Of RndvPlIiLang)
        SpreadSheet = New HashSet(Of RndvPlIiSpreadSheet)
        RndvPlIiDc = New HashSet(Of RndvPlIiDc)
    End Sub

    ''' <summary>
    ''' Many members depend on this parent: the filter configuration, the language parent,
    ''' LOOK_UP_PTR_IE and Format.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIe() As RndvIe

    <AccessRightObject>
    Public Overridable Property RndvPlIiAc() As ICollection(Of RndvPlIiAc)

    Public Overridable Property RndvPlIc() As RndvPlIc

    Public Overridable Property RndvPlIiLang() As ICollection(Of RndvPlIiLang)

    Public Overridable Property RndvPl() As RndvPl


    ''' <summary>
    ''' Implements the spreadsheet collection of IHasSpreadSheet and is initialized in the
    ''' constructor.
    ''' </summary>
    Public Overridable Property SpreadSheet() As ICollection(Of RndvPlIiSpreadSheet) Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvPlIiSpreadSheet).SpreadSheet

    Public Overridable Property RndvPlIiDc() As ICollection(Of RndvPlIiDc)

    ''' <summary>
    ''' Text formatting is delegated to RnDConnection.GetStringFunction with this entity as the
    ''' argument.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Represents one workflow info field row for Entity Framework, keyed by the WF, IC, ICNODE, II and
' IINODE columns. Flag and choice values are stored as string columns such as HIDDEN_STR and
' exposed as typed wrappers that convert with EdmFunctions on read and GetDescription on write.
' The three localizable texts (II_SHORT_DESC, VALUE or IIVALUE, DSP_TITLE) switch on
' UpdateLanguageInstanceDelegate: when it is set, writes go to the delegate and reads come from
' the COMPUTED copies, otherwise both use the MAIN columns. Lookup pointer, format, filter parent
' and language parent all come from the RndvIe navigation, so these members need it loaded.
Option Explicit On
Option Infer Off
Option Strict Off
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports System.Linq.Expressions
Imports System.Data.Entity
Imports RnD.Model.EF.Enums
Imports RnD.Common.MetaData
Imports RnD.Common.History


''' <summary>
''' The many interfaces are mostly met by private explicit members that forward to the public column
''' properties, so interface callers and direct callers share the same storage.
''' </summary>
<ObjectType(ObjectType.WorkflowInfoField, 76)>
<HistoryTable(GetType(RndvWfIcHs))>
<HistoryDetails(GetType(RndvWfIiHsDetails))>
Public Class RndvWfIi
    Inherits BaseEntity
    Implements IEntityWithComment, IEventRules, IFilterableEntity, IInfoFieldEntity, IEntityWithAccessRights, IHasLocalizableValue, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IStatusChangingEntity, IHasSpreadSheet(Of RndvSpreadSheetOp, RndvWfIiSpreadSheet)


#Region "IErrorRules"
    ''' <summary>
    ''' Starts as Nothing and is created only on first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Lazy creation means callers always receive a list they can append to, and every read
            ' after the first returns that same instance.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.IS_NOT_AVL_OR_DELETED, later writes are
            ' ignored, so that marker survives any later audit update. While mWHAT is still
            ' Nothing, the comparison is unequal and the first value is stored.
            If mWHAT <> Global.RnD.Common.Enums.What.IS_NOT_AVL_OR_DELETED.GetDescription Then mWHAT = value
        End Set
    End Property
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    Public Property WHY As String Implements IEntityWithComment.WHY

#End Region

    ''' <summary>
    ''' History is on by default for each new instance, and a caller has to switch it off
    ''' explicitly.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
    ''' <summary>
    ''' The entity serves as its own audit record, so the audit fields above are read straight from
    ''' this object.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Only the collection navigations are created, so a new entity can take access rights,
    ''' language rows, spreadsheet rows and Dc rows before EF loads anything. RndvIe, RndvWfIc and
    ''' RndvWf stay Nothing until assigned or loaded.
    ''' </summary>
    Public Sub New()
        Me.RndvWfIiAc = New HashSet(Of RndvWfIiAc)
        Me.RndvWfIiLang = New HashSet(Of RndvWfIiLang)

        ' Assigned through the SpreadSheet property, which stores it in _RndvWfIiSpreadSheet.
        Me.SpreadSheet = New HashSet(Of RndvWfIiSpreadSheet)
        Me.RndvWfIiDc = New HashSet(Of RndvWfIiDc)

    End Sub

#Region "IHasFilterEntity"

    ''' <summary>
    ''' The value is kept on the parent RndvIe, not on this row. Both get and set dereference RndvIe
    ''' without a check, so they throw NullReferenceException when it is not loaded.
    ''' </summary>
    Public Property LOOK_UP_PTR_IE As LookUpPtrIE Implements IInfoFieldEntity.LOOK_UP_PTR_IE
        Get
            Return RndvIe.LOOK_UP_PTR_IE
        End Get
        Set(value As LookUpPtrIE)
            RndvIe.LOOK_UP_PTR_IE = value
        End Set
    End Property

    ''' <summary>
    ''' Filtering configuration is taken from the parent RndvIe.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvIe
        End Get
    End Property


#End Region

#Region "Implement IInfoFieldEntity"


    ''' <summary>
    ''' Explicit interface members like this one forward one to one to the public properties of the
    ''' same name and add no logic of their own.
    ''' </summary>
    Private Property IInfoFieldEntity_II_SHORT_DESC As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            Return II_SHORT_DESC
        End Get
        Set(value As String)
            II_SHORT_DESC = value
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
    ''' The interface's IIVALUE maps to VALUE, so interface writes also go through the
    ''' language-delegate switch and blank-to-Nothing normalization.
    ''' </summary>
    Private Property IInfoFieldEntity_IIVALUE As String Implements IInfoFieldEntity.IIVALUE
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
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
    Private Property IInfoFieldEntity_MANDATORY As ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            Return MANDATORY
        End Get
        Set(value As ThreeState)
            MANDATORY = value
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
    Private Property IInfoFieldEntity_II As Decimal Implements IInfoFieldEntity.II
        Get
            Return II
        End Get
        Set(value As Decimal)
            II = value
        End Set
    End Property
    Private Property IInfoFieldEntity_IE_VERSION As Decimal? Implements IInfoFieldEntity.IE_VERSION
        Get
            Return IE_VERSION
        End Get
        Set(value As Decimal?)
            IE_VERSION = value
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

#End Region

#Region "Implement IEntityWithAccessrights"

    ''' <summary>
    ''' Access right is kept as text in AR_STR through the AR wrapper.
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
            ' ToList returns a new list on each read, so adding to the result does not change
            ' RndvWfIiAc.
            Return Me.RndvWfIiAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

#End Region

#Region "Implement IEntityWithLanguageEntity"

    ''' <summary>
    ''' Language fallback resolves against the parent RndvIe.
    ''' </summary>
    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvIe
        End Get
    End Property


    ''' <summary>
    ''' Pairs each localizable property of RndvWfIiLang with its counterpart on RndvIeLang. The
    ''' names differ: II_SHORT_DESC maps to SHORT_DESC and IIVALUE maps to IEVALUE. The cache key is
    ''' the runtime type name, so an instance of a subclass is stored under that subclass's own
    ''' name.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, _
                                                                             New Dictionary(Of Reflection.PropertyInfo, Reflection.PropertyInfo) From
                                                                             {
                                          {GetType(RndvWfIiLang).GetProperty("II_SHORT_DESC"), GetType(RndvIeLang).GetProperty("SHORT_DESC")},
                                          {GetType(RndvWfIiLang).GetProperty("DSP_TITLE"), GetType(RndvIeLang).GetProperty("DSP_TITLE")},
                                          {GetType(RndvWfIiLang).GetProperty("IIVALUE"), GetType(RndvIeLang).GetProperty("IEVALUE")}
                                              })
        End Get
    End Property

    ''' <summary>
    ''' Reads the COMPUTED copy while a language delegate is attached, and otherwise reads the
    ''' II_SHORT_DESC_MAIN column.
    ''' </summary>
    <IgnoreTrack> Public Property II_SHORT_DESC As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.II_SHORT_DESC_COMPUTED
            Else
                Return Me.II_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Empty or whitespace input, for example "   ", is stored as Nothing.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless LocalizableProperties("RndvWfIi") holds exactly one
                ' property named II_SHORT_DESC.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfIi").Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
            Else
                Me.II_SHORT_DESC_MAIN = value
            End If
            ' Runs in both branches, so a read in delegate mode returns what was just written.
            Me.II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' The initializer runs before any constructor body, while _IIVALUE_COMPUTED is still Nothing,
    ''' so this starts as Nothing. It is updated later by the IIVALUE_COMPUTED setter and the VALUE
    ''' setter.
    ''' </summary>
    Private Property IIVALUE_COMPUTED_TEMP As String = IIVALUE_COMPUTED

    ''' <summary>
    ''' Plain settable property. Nothing in this class assigns it.
    ''' </summary>
    Friend Property [OverridableParentView] As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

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
    ''' Follows the same delegate switch as II_SHORT_DESC, but reads and writes
    ''' IIVALUE_COMPUTED_TEMP instead of the obsolete COMPUTED property. The delegate receives the
    ''' property named IIVALUE, not VALUE, which matches the key used in the language mapping.
    ''' </summary>
    <CanBeOverridenAttribute("IEVALUE")>
    <IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.IIVALUE_COMPUTED_TEMP
            Else
                Return Me.IIVALUE_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank text becomes Nothing before it is routed anywhere.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfIi").Single(Function(x) x.Name = "IIVALUE"), value, Me)
            Else
                Me.IIVALUE_MAIN = value
            End If
            ' Keeps the value readable in delegate mode, where the getter returns this copy.
            Me.IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    ''' <summary>
    ''' Same delegate and MAIN switch as II_SHORT_DESC, applied to the display title.
    ''' </summary>
    <CanBeOverriden("DSP_TITLE")>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one localizable property of RndvWfIi is named
                ' DSP_TITLE.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWfIi").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Unlike LOOK_UP_PTR_IE, this guards a missing parent and returns an empty string
            ' instead of throwing.
            If Me.RndvIe Is Nothing Then Return String.Empty
            Return Me.RndvIe.FORMAT
        End Get
    End Property

    ''' <summary>
    ''' Excluded from serialization. While it is Nothing, the localizable properties read and write
    ''' their MAIN columns.
    ''' </summary>
    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a new list on each call, so callers must use AttachLanguageEntity to add rows.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasParentLanguageEntity.LanguageView
        Get
            Return Me.RndvWfIiLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property
    ''' <summary>
    ''' Nothing is silently ignored.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            ' With Option Strict Off, the argument is converted to RndvWfIiLang at run time, so
            ' any other ILanguageEntity implementation throws InvalidCastException here.
            Me.RndvWfIiLang.Add(aLangEntity)
        End If
    End Sub


#End Region

    'add key for live objects - this is because there was embedded multikey in FK
    <EntityKey(1)>
    Public Property WF As Decimal
    ''' <summary>
    ''' The EntityKey order numbers set the position of each column in the composite key: WF, IC,
    ''' ICNODE, II, then IINODE.
    ''' </summary>
    <EntityKey(2)>
    Public Property IC As Decimal
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    <EntityKey(4)>
    Public Property II As Decimal
    ''' <summary>
    ''' The COMPUTED and MAIN properties below are raw storage behind the localizable properties.
    ''' Their setters are Protected and they are marked Obsolete, so code elsewhere should go
    ''' through II_SHORT_DESC, VALUE and DSP_TITLE.
    ''' </summary>
    Private _II_SHORT_DESC_COMPUTED As String
    <Obsolete()>
    Public Property II_SHORT_DESC_COMPUTED As String
        Get
            Return _II_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_COMPUTED = value
        End Set
    End Property
    <EntityKey(6)>
    Public Property IINODE As Decimal
    Public Property IE_VERSION As Decimal?
    Private _IIVALUE_COMPUTED As String
    <Obsolete()>
    Public Property IIVALUE_COMPUTED As String
        Get
            Return _IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IIVALUE_COMPUTED = value
            ' Copies the loaded value into the TEMP field, so VALUE in delegate mode sees what EF
            ' materialized into this column.
            IIVALUE_COMPUTED_TEMP = value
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
    ''' Stored as text in IS_PROTECTED_STR. Reading converts through EdmFunctions.ConvertThreeState
    ''' and writing stores the enum's description, so a round trip depends on that converter
    ''' accepting the description. MANDATORY and HIDDEN follow the same pattern.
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
    ''' Through IInfoFieldEntity, HIDDEN is reached via its explicit forwarder, which reads and
    ''' writes this same string-backed value.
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
    ''' The display type is persisted as its description text and parsed back with
    ''' EdmFunctions.ConvertDisplayType.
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
    ''' A NullableBool is stored as text. ACTIVE and COMMENT_REQUIRED use the same
    ''' ConvertNullableBool and GetDescription pairing.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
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
    ''' Lifecycle members read this, so its value also passes through the string column
    ''' ALLOW_MODIFY_STR.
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
    ''' Deactivation is expressed through this string-backed flag rather than by removing the row.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Public Property CALC_FORMULA As String
    Public Property IDENTIFIER As String
    ''' <summary>
    ''' Independent of VALUE: setting one does not update the other.
    ''' </summary>
    Public Property IIVALUEF As Double?
    Public Property RADIO_BUTTON_GROUP As String
    Public Property REFERENCE As String
    Public Property OBJECT_TYPE As String
    Private _COMMENT_REQUIRED_STR As String
    <Obsolete()>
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
            Return EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property
    ''' <summary>
    ''' The MAIN columns are written by the localizable setters only when no language delegate is
    ''' attached.
    ''' </summary>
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

    Private _AR_STR As String
    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property
    ''' <summary>
    ''' Converted with EdmFunctions.ConvertAccessRight. The private AccessRight interface member
    ''' reads and writes through this property.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

#Region "Navigation ENT"

    ''' <summary>
    ''' The parent that supplies LOOK_UP_PTR_IE, FORMAT, the filter parent and the language parent.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIe As RndvIe
    <AccessRightObject>
    Public Overridable Property RndvWfIiAc As ICollection(Of RndvWfIiAc)
    Public Overridable Property RndvWfIiLang As ICollection(Of RndvWfIiLang)
    Public Overridable Property RndvWfIc As RndvWfIc
    Public Overridable Property RndvWf As RndvWf

    ''' <summary>
    ''' Explicit backing field behind SpreadSheet, which the constructor fills with an empty set.
    ''' </summary>
    Private _RndvWfIiSpreadSheet As ICollection(Of RndvWfIiSpreadSheet)
    Public Overridable Property SpreadSheet As ICollection(Of RndvWfIiSpreadSheet) Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvWfIiSpreadSheet).SpreadSheet
        Get
            Return Me._RndvWfIiSpreadSheet
        End Get
        Set(value As ICollection(Of RndvWfIiSpreadSheet))
            Me._RndvWfIiSpreadSheet = value
        End Set
    End Property

    ''' <summary>
    ''' Created empty in the constructor, like the other collection navigations.
    ''' </summary>
    Public Overridable Property RndvWfIiDc As ICollection(Of RndvWfIiDc)
#End Region

    ''' <summary>
    ''' The text form is left entirely to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Represents one info field on a request, keyed by five decimal parts and linked to its
' configuration entry RndvIe, its parents RndvRqIc and RndvRq, and child collections for access
' rights, languages, spreadsheet rows and Dc rows. The short description, value and display title
' are localizable. While a language delegate is attached, reads come from the computed copy and
' writes go through the delegate; otherwise the main copy is read and written. Flag settings are
' stored as description strings in Obsolete *_STR properties and exposed as enums through the
' EdmFunctions converters. Audit, lifecycle and history fields serve the auditing and lifecycle
' interfaces.
Imports System.Reflection
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports RnD.Common.History
Imports RnD.Common.MetaData
Imports RnD.Common

<Attributes.ObjectType(Global.RnD.Common.Enums.ObjectType.RequestInfoField, 44), HistoryTable(GetType(RndvRqIcHs)), HistoryDetails(GetType(RndvRqIiHsDetails))>
Public Class RndvRqIi
    Inherits BaseEntity
    Implements IEntityWithComment, IEventRules, IFilterableEntity, IInfoFieldEntity, IUiSynchronizable, IEntityWithAccessRights, IHasLocalizableValue, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IStatusChangingEntity, IHasSpreadSheet(Of RndvSpreadSheetOp, RndvRqIiSpreadSheet)

    ''' <summary>
    ''' Backing fields for the raw column values; each is reached through its Obsolete property,
    ''' whose setter is Protected.
    ''' </summary>
    Private _IIVALUE_COMPUTED As String
    Private _IIVALUE_MAIN As String
    Private _DSP_TITLE_COMPUTED As String
    Private _DSP_TITLE_MAIN As String
    Private _II_SHORT_DESC_COMPUTED As String
    Private _II_SHORT_DESC_MAIN As String
    Private _IS_PROTECTED_STR As String
    Private _MANDATORY_STR As String
    Private _HIDDEN_STR As String
    Private _DSP_TP_STR As String
    Private _LOG_HS_STR As String
    Private _ALLOW_MODIFY_STR As String
    Private _ACTIVE_STR As String
    Private _AR_STR As String
    Private _COMMENT_REQUIRED_STR As String
    Private _RndvRqIiSpreadSheet As ICollection(Of RndvRqIiSpreadSheet)
    ''' <summary>
    ''' Stays Nothing until LifeCycleEvaluationPath is first read.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?)

    Public Sub New()
        ' Copies IIVALUE_COMPUTED into the slot that VALUE reads under a delegate; the
        ' IIVALUE_COMPUTED setter keeps the two in step afterwards.
        IIVALUE_COMPUTED_TEMP = IIVALUE_COMPUTED
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True
        ' Collections start empty, so code can add children to a new entity without null checks.
        RndvRqIiAc = New HashSet(Of RndvRqIiAc)()
        RndvRqIiLang = New HashSet(Of RndvRqIiLang)()
        SpreadSheet = New HashSet(Of RndvRqIiSpreadSheet)()
        RndvRqIiDc = New HashSet(Of RndvRqIiDc)()
    End Sub

    <IgnoreMap(), IgnoreUpdate(1603)>
    Public Property WHY As String Implements IEntityWithComment.WHY

    ''' <summary>
    ''' The configuration entry acts as the filtering parent; this is Nothing when RndvIe isn't
    ''' loaded.
    ''' </summary>
    Private ReadOnly Property Config As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return RndvIe
        End Get
    End Property

    ''' <summary>
    ''' Nothing is stored on this row: reads and writes pass straight to RndvIe, so RndvIe must be
    ''' set or a NullReferenceException follows, unlike Format, which checks for Nothing.
    ''' </summary>
    Public Property LOOK_UP_PTR_IE As LookUpPtrIE Implements IInfoFieldEntity.LOOK_UP_PTR_IE
        Get
            Return RndvIe.LOOK_UP_PTR_IE
        End Get
        Set(value As LookUpPtrIE)
            RndvIe.LOOK_UP_PTR_IE = value
        End Set
    End Property

    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list on each read, so adding to the result leaves RndvRqIiAc unchanged.
            Return RndvRqIiAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvIe
        End Get
    End Property

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasOverridableLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' GetOrAdd caches the mapping per runtime type name. Keys are RndvRqIiLang properties
            ' and values are the matching RndvIeLang properties, so the request value IIVALUE
            ' pairs with the configuration value IEVALUE, the same name given to CanBeOverriden on
            ' VALUE.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                {GetType(RndvRqIiLang).GetProperty("II_SHORT_DESC"), GetType(RndvIeLang).GetProperty("SHORT_DESC")},
                {GetType(RndvRqIiLang).GetProperty("DSP_TITLE"), GetType(RndvIeLang).GetProperty("DSP_TITLE")},
                {GetType(RndvRqIiLang).GetProperty("IIVALUE"), GetType(RndvIeLang).GetProperty("IEVALUE")}
            })
        End Get
    End Property

    <IgnoreTrack()>
    Public Property II_SHORT_DESC As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            ' Without a language delegate the main column value is returned; with one, the
            ' computed copy that the setter also updates is returned.
            Return If(AddLanguageInstanceDelegate Is Nothing, II_SHORT_DESC_MAIN, II_SHORT_DESC_COMPUTED)
        End Get
        Set(value As String)
            ' db has empty strings
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            ' With a delegate attached, the main copy is left unchanged and the delegate receives
            ' the property metadata, the value and this entity. Single throws if
            ' LocalizableProperties for RndvRqIi has no II_SHORT_DESC entry or has more than one.
            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRqIi").Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
            Else
                II_SHORT_DESC_MAIN = value
            End If
            ' This is set on both paths, so a read under a delegate returns what was just written.
            ' For example, setting "  " stores Nothing here and, without a delegate, in the main
            ' copy too.
            II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Holds what VALUE returns under a delegate. It is fed by the constructor, the
    ''' IIVALUE_COMPUTED setter and the VALUE setter, and it is named in the OverridableParentView
    ''' column expression.
    ''' </summary>
    Private Property IIVALUE_COMPUTED_TEMP As String

    ''' <summary>
    ''' The column expression passes IIVALUE_COMPUTED_TEMP, IIVALUE_MAIN and a language id parameter
    ''' to a database function; AutoRefresh is off for this RndvRqIiLang mapping.
    ''' </summary>
    <Map("RndvRqIiLang", AutoRefresh:=False), ColumnName("exec_pkg.get_pkg_label_value(IIVALUE_COMPUTED_TEMP,IIVALUE_MAIN,:lngId)", True)>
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
    <CanBeOverriden("IEVALUE"), IgnoreTrack()>
    Public Property VALUE As String Implements IInfoFieldEntity.IIVALUE, IHasLocalizableValue.VALUE
        Get
            ' Under a delegate this reads IIVALUE_COMPUTED_TEMP, not IIVALUE_COMPUTED.
            Return If(AddLanguageInstanceDelegate Is Nothing, IIVALUE_MAIN, IIVALUE_COMPUTED_TEMP)
        End Get
        Set(value As String)
            ' db has empty strings
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Same delegate call as II_SHORT_DESC, keyed on the IIVALUE metadata entry.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRqIi").Single(Function(x) x.Name = "IIVALUE"), value, Me)
            Else
                IIVALUE_MAIN = value
            End If
            ' Unlike in the other two localizable setters, the write lands in the temp slot, so
            ' IIVALUE_COMPUTED keeps its loaded value.
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <CanBeOverriden("DSP_TITLE"), IgnoreTrack()>
    Public Property DSP_TITLE As String Implements IInfoFieldEntity.DSP_TITLE
        Get
            Return If(AddLanguageInstanceDelegate Is Nothing, DSP_TITLE_MAIN, DSP_TITLE_COMPUTED)
        End Get
        Set(value As String)
            ' db has empty strings
            If String.IsNullOrWhiteSpace(value) Then value = Nothing

            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvRqIi").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If
            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns an empty string rather than Nothing when no configuration entry is loaded.
            If RndvIe Is Nothing Then Return String.Empty
            Return RndvIe.FORMAT
        End Get
    End Property

    ''' <summary>
    ''' Excluded from serialization; whether it is set decides which copy the three localizable
    ''' properties read and write.
    ''' </summary>
    <IgnoreSerialization()>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list on each read, like AccessRights.
            Return RndvRqIiLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored. Any type other than RndvRqIiLang makes DirectCast throw an
        ' InvalidCastException.
        If aLangEntity Is Nothing Then Return
        RndvRqIiLang.Add(DirectCast(aLangEntity, RndvRqIiLang))
    End Sub

    ''' <summary>
    ''' The EntityKey numbers give the composite key order: RQ, IC, ICNODE, II, IINODE.
    ''' </summary>
    <EntityKey(1)>
    Public Property RQ As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal Implements IInfoFieldEntity.IC

    <EntityKey(3)>
    Public Property ICNODE As Decimal

    <EntityKey(4)>
    Public Property II As Decimal Implements IInfoFieldEntity.II

    <EntityKey(5)>
    Public Property IINODE As Decimal

    Public Property IE_VERSION As Decimal? Implements IInfoFieldEntity.IE_VERSION

    <Obsolete>
    Public Property IIVALUE_COMPUTED As String
        Get
            Return _IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IIVALUE_COMPUTED = value
            ' Keeps the temp slot in step, so a freshly loaded computed value is what VALUE
            ' returns under a delegate.
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <Obsolete>
    Public Property IIVALUE_MAIN As String
        Get
            Return _IIVALUE_MAIN
        End Get
        Protected Set(value As String)
            _IIVALUE_MAIN = value
        End Set
    End Property

    Public Property POS_X As Decimal Implements IInfoFieldEntity.POS_X

    Public Property POS_Y As Decimal Implements IInfoFieldEntity.POS_Y

    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Public Property DSP_LEN As Decimal Implements IInfoFieldEntity.DSP_LEN

    Public Property DSP_ROWS As Decimal Implements IInfoFieldEntity.DSP_ROWS

    Public Property II_CLASS As String Implements IInfoFieldEntity.II_CLASS

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    <IgnoreMap(), IgnoreUpdate(1601)>
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    <IgnoreMap(), IgnoreUpdate(1649)>
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Public Property IIVALUEF As Double? Implements IInfoFieldEntity.IIVALUEF

    Public Property CALC_FORMULA As String

    Public Property IDENTIFIER As String

    Public Property RADIO_BUTTON_GROUP As String

    <Obsolete()>
    Public Property II_SHORT_DESC_COMPUTED As String
        Get
            Return _II_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    <Obsolete()>
    Public Property II_SHORT_DESC_MAIN As String
        Get
            Return _II_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_MAIN = value
        End Set
    End Property

    <Obsolete()>
    Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    Public Property IS_PROTECTED As ThreeState Implements IInfoFieldEntity.IS_PROTECTED
        Get
            ' The column holds the enum's description text. ConvertThreeState turns the text back
            ' into the enum and the setter stores GetDescription(), so every typed flag below
            ' round-trips through that text.
            Return Enums.EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property

    Public Property MANDATORY As ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            Return Enums.EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    Public Property HIDDEN As ThreeState Implements IInfoFieldEntity.HIDDEN
        Get
            Return Enums.EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property

    Public Property DSP_TP As DisplayType Implements IInfoFieldEntity.DSP_TP
        Get
            Return Enums.EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS As NullableBool Implements IInfoFieldEntity.LOG_HS
        Get
            ' ConvertNullableBool is shared by LOG_HS, ACTIVE and COMMENT_REQUIRED.
            Return Enums.EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    <IgnoreTrack()>
    Public Property ALLOW_MODIFY As AllowModify Implements IStatusChangingEntity.ALLOW_MODIFY
        Get
            Return Enums.EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    <IgnoreTrack()>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    Public Property AR As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return Enums.EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
    End Property

    <Obsolete()>
    Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other typed flags, this one implements no interface member.
    ''' </summary>
    Public Property COMMENT_REQUIRED As NullableBool
        Get
            Return Enums.EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
    End Property

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first read, so callers get a list they can append to that persists
            ' between reads.
            If mLifeCycleEvaluationPath Is Nothing Then mLifeCycleEvaluationPath = New List(Of Decimal?)()
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    <IgnoreMap(), IgnoreUpdate(1659)>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the NEW_CHAPTER description, every later assignment is ignored. For
            ' example, setting NEW_CHAPTER and then another value leaves NEW_CHAPTER.
            If mWHAT = Global.RnD.Common.Enums.What.NEW_CHAPTER.GetDescription() Then Return
            mWHAT = value
        End Set
    End Property

    <IgnoreMap(), IgnoreUpdate(1587)>
    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    <IgnoreMap(), IgnoreUpdate(1622)>
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    <IgnoreMap(), IgnoreUpdate(1548)>
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Set True by the constructor.
    ''' </summary>
    Public Property EnableHistory As Boolean Implements IAuditable.EnableHistory

    <IgnoreFilter(), IgnoreSelection()>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity serves as its own audit record.
            Return Me
        End Get
    End Property

    Public Overridable Property RndvRqIc As RndvRqIc

    ''' <summary>
    ''' Supplies LOOK_UP_PTR_IE, FORMAT, the filtering parent and the parent language view.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIe As RndvIe

    <AccessRightObject>
    Public Overridable Property RndvRqIiAc As ICollection(Of RndvRqIiAc)

    Public Overridable Property RndvRqIiLang As ICollection(Of RndvRqIiLang)

    Public Overridable Property RndvRq As RndvRq

    ''' <summary>
    ''' Backed by _RndvRqIiSpreadSheet; the constructor gives it an empty HashSet.
    ''' </summary>
    Public Overridable Property SpreadSheet As ICollection(Of RndvRqIiSpreadSheet) Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvRqIiSpreadSheet).SpreadSheet
        Get
            Return _RndvRqIiSpreadSheet
        End Get
        Set(value As ICollection(Of RndvRqIiSpreadSheet))
            _RndvRqIiSpreadSheet = value
        End Set
    End Property

    Public Overridable Property RndvRqIiDc As ICollection(Of RndvRqIiDc)

    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

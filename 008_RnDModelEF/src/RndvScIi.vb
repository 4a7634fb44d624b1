' Defines an entity for a row identified by a five-part composite key. The row holds an info
' field's value, display settings and flags. It links to a configuration parent RndvIe, a parent
' RndvScIc and RndvSc, and to child collections for access rights, language rows, spreadsheet rows
' and RndvScIiDc. Flag and type columns are stored as description strings and exposed as typed
' enums that are converted on every read and write. The localizable texts II_SHORT_DESC, VALUE and
' DSP_TITLE switch on UpdateLanguageInstanceDelegate: without it they use the MAIN columns, and
' with it writes go through the delegate while reads come from COMPUTED copies that each write
' refreshes. The delegate must therefore be attached before values meant for it are set. Format,
' look-up pointer, filtering and the parent language view all read from RndvIe, the explicit
' interface members forward to the public columns, and the audit fields let the entity act as its
' own auditable object.
Imports System.Reflection
Imports RnD.Common
Imports System.Collections.Concurrent
Imports System.Linq.Expressions
Imports RnD.Model.EF.Attributes
Imports RnD.Common.Attributes
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Enums
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History

''' <summary>
''' The attributes register the entity's object type and name the types that receive its history
''' rows and history details.
''' </summary>
<ObjectType(RnD.Common.Enums.ObjectType.SampleInfoField, 56)>
<HistoryTable(GetType(RndvScIcHs))>
<HistoryDetails(GetType(RndvScIiHsDetails))>
Public Class RndvScIi
    Inherits BaseEntity
    Implements IEntityWithComment
    Implements IEventRules
    Implements IFilterableEntity
    Implements IInfoFieldEntity
    Implements IUiSynchronizable
    Implements IEntityWithAccessRights

    Implements IHasLocalizableValue
    Implements IHasOverridableLanguageEntity
    Implements IHasParentLanguageEntity
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IHasAuditableEntity
    Implements IDeactivatableEntity
    Implements IStatusChangingEntity
    Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvScIiSpreadSheet)

    ''' <summary>
    ''' Starts every child collection as an empty set so that Add, Cast and ToList work on a new
    ''' instance without null checks. RndvScIiAc feeds AccessRights, RndvScIiLang feeds LanguageView
    ''' and AttachLanguageEntity, and SpreadSheet is exposed through IHasSpreadSheet.
    ''' </summary>
    Public Sub New()
        Me.RndvScIiAc = New HashSet(Of RndvScIiAc)
        Me.RndvScIiLang = New HashSet(Of RndvScIiLang)
        Me.SpreadSheet = New HashSet(Of RndvScIiSpreadSheet)
        Me.RndvScIiDc = New HashSet(Of RndvScIiDc)
    End Sub

#Region "Legacy DB mapping"

    Public Property WHY As String Implements IEntityWithComment.WHY

#End Region

#Region "Interface implementations"
#Region "IFilterableEntity"
    ''' <summary>
    ''' Filtering resolves through the configuration parent RndvIe, so this returns Nothing while
    ''' that navigation is unset or not loaded.
    ''' </summary>
    Private ReadOnly Property ConfigurationalEntity As IParentOfFilterableEntity Implements IFilterableEntity.ConfigurationalEntity
        Get
            Return Me.RndvIe
        End Get
    End Property
#End Region

#Region "IInfoFieldEntity"
    ''' <summary>
    ''' Get / Set Look-up pointer
    ''' </summary>
    Public Property LOOK_UP_PTR_IE As LookUpPtrIE Implements IInfoFieldEntity.LOOK_UP_PTR_IE
        Get
            ' The look-up pointer is not stored on this row. Both get and set go to the parent
            ' RndvIe, so RndvIe must be assigned first or a NullReferenceException follows, and a
            ' set changes the parent object itself rather than this row.
            Return Me.RndvIe.LOOK_UP_PTR_IE
        End Get
        Set(value As LookUpPtrIE)
            Me.RndvIe.LOOK_UP_PTR_IE = value
        End Set
    End Property

    ''' <summary>
    ''' The private IInfoFieldEntity_ members are explicit interface implementations that forward to
    ''' the public columns, so callers using the interface get the same localization switch and enum
    ''' conversion as direct callers.
    ''' </summary>
    Private Property IInfoFieldEntity_II_SHORT_DESC As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            Return Me.II_SHORT_DESC
        End Get
        Set(value As String)
            Me.II_SHORT_DESC = value
        End Set
    End Property
    Private Property IInfoFieldEntity_POS_X As Decimal Implements IInfoFieldEntity.POS_X
        Get
            Return Me.POS_X
        End Get
        Set(value As Decimal)
            Me.POS_X = value
        End Set
    End Property
    Private Property IInfoFieldEntity_POS_Y As Decimal Implements IInfoFieldEntity.POS_Y
        Get
            Return Me.POS_Y
        End Get
        Set(value As Decimal)
            Me.POS_Y = value
        End Set
    End Property
    Private Property IInfoFieldEntity_LOG_HS As NullableBool Implements IInfoFieldEntity.LOG_HS
        Get
            Return Me.LOG_HS
        End Get
        Set(value As NullableBool)
            Me.LOG_HS = value
        End Set
    End Property
    Private Property IInfoFieldEntity_IS_PROTECTED As ThreeState Implements IInfoFieldEntity.IS_PROTECTED
        Get
            Return Me.IS_PROTECTED
        End Get
        Set(value As ThreeState)
            Me.IS_PROTECTED = value
        End Set
    End Property
    Private Property IInfoFieldEntity_HIDDEN As ThreeState Implements IInfoFieldEntity.HIDDEN
        Get
            Return Me.HIDDEN
        End Get
        Set(value As ThreeState)
            Me.HIDDEN = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other forwarders this one is public; it reads and writes through VALUE, so it
    ''' follows the same delegate-or-MAIN-column switch.
    ''' </summary>
    Public Property IIVALUE As String Implements IInfoFieldEntity.IIVALUE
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
            Return Me.DSP_LEN
        End Get
        Set(value As Decimal)
            Me.DSP_LEN = value
        End Set
    End Property
    Private Property IInfoFieldEntity_DSP_ROWS As Decimal Implements IInfoFieldEntity.DSP_ROWS
        Get
            Return Me.DSP_ROWS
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
    Private Property IInfoFieldEntity_DSP_TP As DisplayType Implements IInfoFieldEntity.DSP_TP
        Get
            Return Me.DSP_TP
        End Get
        Set(value As DisplayType)
            Me.DSP_TP = value
        End Set
    End Property
    Private Property IInfoFieldEntity_MANDATORY As ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            Return Me.MANDATORY
        End Get
        Set(value As ThreeState)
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
#End Region

#Region "IAccessRightEntity"

    ''' <summary>
    ''' The access right is held in AR, which is stored as its description string in AR_STR.
    ''' </summary>
    Private Property AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return Me.AR
        End Get
        Set(value As AccessRight)
            Me.AR = value
        End Set
    End Property
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Builds a new list on each read, so adding to or removing from the result does not
            ' change RndvScIiAc.
            Return Me.RndvScIiAc.Cast(Of IAccessRightEntity)().ToList()
        End Get
    End Property
#End Region

#Region "IHasLanguageEntity"

    Private ReadOnly Property ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            ' The parent language view is the configuration parent RndvIe;
            ' LocalizablePropertyNameMapping pairs this row's language properties with those of
            ' RndvIeLang.
            Return Me.RndvIe
        End Get
    End Property

#Region "Localization"

    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            ' Keyed by the runtime type name: the first call stores this mapping of RndvScIiLang
            ' properties to their RndvIeLang counterparts (II_SHORT_DESC to SHORT_DESC, DSP_TITLE
            ' to DSP_TITLE, IIVALUE to IEVALUE), and later calls return the stored dictionary. The
            ' new dictionary argument is still built on every call because it is evaluated before
            ' GetOrAdd runs. Renaming any of these properties makes GetProperty return Nothing,
            ' and the collection initializer then throws on the Nothing key.
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(Me.GetType.Name, New Dictionary(Of PropertyInfo, PropertyInfo)() From {
                {GetType(RndvScIiLang).GetProperty("II_SHORT_DESC"), GetType(RndvIeLang).GetProperty("SHORT_DESC")},
                {GetType(RndvScIiLang).GetProperty("DSP_TITLE"), GetType(RndvIeLang).GetProperty("DSP_TITLE")},
                {GetType(RndvScIiLang).GetProperty("IIVALUE"), GetType(RndvIeLang).GetProperty("IEVALUE")}
                })

        End Get
    End Property

#End Region
    <IgnoreTrack>
    Public Property II_SHORT_DESC As String
        Get
            ' Two modes: while a language-update delegate is attached, the text comes from the
            ' COMPUTED column, which every set refreshes; otherwise it comes from the MAIN column.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.II_SHORT_DESC_COMPUTED
            Else
                Return Me.II_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so both an empty string and a
            ' string of spaces clear the text.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The delegate receives the PropertyInfo registered under "RndvScIi" with this
                ' name. The key lookup throws if "RndvScIi" is not registered, and Single throws
                ' if the registry has no such entry or more than one.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item("RndvScIi").Single(Function(x) x.Name = "II_SHORT_DESC"), value, Me)
            Else
                Me.II_SHORT_DESC_MAIN = value
            End If
            ' Set in both modes so that, once a delegate is attached, the getter returns the value
            ' just written rather than the previously loaded one.
            Me.II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' The initializer runs when the object is constructed, while _IIVALUE_COMPUTED is still
    ''' Nothing, so this copy starts as Nothing. The IIVALUE_COMPUTED setter then copies each loaded
    ''' or assigned value into it, and in delegate mode VALUE reads and writes this copy instead of
    ''' the mapped column.
    ''' </summary>
    Private Property IIVALUE_COMPUTED_TEMP As String = Me.IIVALUE_COMPUTED

    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' The CanBeOverriden argument names the RndvIe-side property, matching the IIVALUE to IEVALUE
    ''' entry in LocalizablePropertyNameMapping.
    ''' </summary>
    <CanBeOverriden("IEVALUE")>
    <IgnoreTrack>
    Public Property VALUE As String Implements IHasLocalizableValue.VALUE
        Get
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.IIVALUE_COMPUTED_TEMP
            Else
                Return Me.IIVALUE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The registry entry is looked up by the name IIVALUE, not VALUE, consistent with
                ' the language-side property name used in the mapping.
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item("RndvScIi").Single(Function(x) x.Name = "IIVALUE"), value, Me)
            Else
                Me.IIVALUE_MAIN = value
            End If
            ' Only the temporary copy is refreshed here; _IIVALUE_COMPUTED keeps whatever was last
            ' set through IIVALUE_COMPUTED.
            Me.IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <CanBeOverriden("DSP_TITLE")>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            ' Same two-mode pattern as II_SHORT_DESC, using the DSP_TITLE_COMPUTED and
            ' DSP_TITLE_MAIN columns.
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return Me.DSP_TITLE_COMPUTED
            Else
                Return Me.DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If Me.UpdateLanguageInstanceDelegate IsNot Nothing Then
                Me.UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties.Item("RndvScIi").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                Me.DSP_TITLE_MAIN = value
            End If
            Me.DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' Returns the parent's FORMAT, or an empty string instead of failing when RndvIe is
            ' not set.
            If Me.RndvIe IsNot Nothing Then
                Return Me.RndvIe.FORMAT
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Private _AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' Excluded from serialization through the attribute. While this is Nothing, every localizable
    ''' property reads and writes its MAIN column directly; once it is assigned, writes route
    ''' through the delegate.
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

    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list of the language rows, so adding to the result does not attach
            ' anything; use AttachLanguageEntity instead.
            Return Me.RndvScIiLang.Cast(Of ILanguageEntity)().ToList()
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored; any ILanguageEntity other than an RndvScIiLang makes the DirectCast
        ' throw InvalidCastException.
        If aLangEntity IsNot Nothing Then
            Me.RndvScIiLang.Add(DirectCast(aLangEntity, RndvScIiLang))
        End If
    End Sub
#End Region
#End Region

#Region "PK"

    ''' <summary>
    ''' The EntityKey arguments give the order of the composite key: SC, IC, ICNODE, II, IINODE.
    ''' </summary>
    <EntityKey(1)> Public Property SC As Decimal
    <EntityKey(2)> Public Property IC As Decimal
    <EntityKey(3)> Public Property ICNODE As Decimal
    <EntityKey(4)> Public Property II As Decimal
    <EntityKey(5)> Public Property IINODE As Decimal
#End Region

#Region "Column definitions"

    Public Property IE_VERSION As Decimal?

    Private _IIVALUE_COMPUTED As String
    ''' <summary>
    ''' The COMPUTED and MAIN columns carry Obsolete and protected setters so outside code works
    ''' through the localizable properties. This setter also copies the value into
    ''' IIVALUE_COMPUTED_TEMP, which keeps VALUE in step with what is loaded.
    ''' </summary>
    <Obsolete>
    Public Property IIVALUE_COMPUTED As String
        Get
            Return _IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IIVALUE_COMPUTED = value
            Me.IIVALUE_COMPUTED_TEMP = value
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
    Public Property DSP_ROWS As Decimal
    Public Property II_CLASS As String
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IStatusChangingEntity.SS

    Public Property IIVALUEF As Double?

    Public Property CALC_FORMULA As String
    Public Property IDENTIFIER As String
    Public Property RADIO_BUTTON_GROUP As String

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

#End Region

#Region "converted to strongly typed canonical ef property"

    ''' <summary>
    ''' Each pair in this region stores an enum as its description string in the _STR column and
    ''' exposes a typed property over it. The setter writes value.GetDescription(), and the getter
    ''' parses the string back with the matching EdmFunctions converter. The typed value is never
    ''' held separately, so changing the string changes what the typed property returns.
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
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertThreeState(Me.IS_PROTECTED_STR)
        End Get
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
    Public Property MANDATORY As ThreeState
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertThreeState(Me.MANDATORY_STR)
        End Get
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
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertThreeState(Me.HIDDEN_STR)
        End Get
    End Property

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
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertDisplayType(Me.DSP_TP_STR)
        End Get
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
    Public Property LOG_HS As NullableBool
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(Me.LOG_HS_STR)
        End Get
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
    ''' Implements IInfoFieldEntity.ALLOW_MODIFY directly, with no private forwarder.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IInfoFieldEntity.ALLOW_MODIFY
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertAllowModify(Me.ALLOW_MODIFY_STR)
        End Get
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
    ''' ACTIVE is the flag behind IDeactivatableEntity and uses the same description-string storage
    ''' as the other flags.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(Me.ACTIVE_STR)
        End Get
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
    ''' AR is also the storage behind IEntityWithAccessRights.AccessRight.
    ''' </summary>
    Public Property AR As AccessRight
        Set(value As AccessRight)
            AR_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertAccessRight(Me.AR_STR)
        End Get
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
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription()
        End Set
        Get
            Return EdmFunctions.ConvertNullableBool(Me.COMMENT_REQUIRED_STR)
        End Get
    End Property

#End Region

#Region "Lifecycle"
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' Created on first read and then reused, so entries that callers add persist on this
            ' instance; with no setter, clearing means calling Clear on the returned list.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

#End Region

#Region "Auditable"
    Private Property mWHAT As String

    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the SpreadSheetChanged description, later assignments, including
            ' Nothing, are ignored. For example, if WHAT is set to that description and then to
            ' any other value, it still returns the SpreadSheetChanged description. Before that
            ' point, any value is stored.
            If mWHAT = RnD.Common.Enums.What.SpreadSheetChanged.GetDescription() Then
            Else
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

#End Region

#Region "EnableHistory"

    ''' <summary>
    ''' History recording starts enabled for each new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory
#End Region

    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            ' The entity is its own auditable object, so WHAT, WHAT_DESCRIPTION, TR_SEQ and EV_SEQ
            ' above are the audit fields used.
            Return Me
        End Get
    End Property

#Region "Mapped Parents, Children, Keys"

#Region "Parent"
    Public Overridable Property RndvScIc As RndvScIc

    ''' <summary>
    ''' RndvIe is the configuration parent and supplies ConfigurationalEntity, LOOK_UP_PTR_IE,
    ''' Format and ParentView.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIe As RndvIe
#End Region

#Region "Child"
    <AccessRightObject>
    Public Overridable Property RndvScIiAc As ICollection(Of RndvScIiAc)

#Region "Language"
    Public Overridable Property RndvScIiLang As ICollection(Of RndvScIiLang)
#End Region
#End Region

#Region "Key"
    Public Overridable Property RndvSc As RndvSc
#End Region

    Private _RndvScIiSpreadSheet As ICollection(Of RndvScIiSpreadSheet)
    ''' <summary>
    ''' Backed by an explicit field; the constructor assigns an empty set, so a new instance has a
    ''' collection until it is replaced.
    ''' </summary>
    Public Overridable Property SpreadSheet As ICollection(Of RndvScIiSpreadSheet) Implements IHasSpreadSheet(Of RndvSpreadSheetOp, RndvScIiSpreadSheet).SpreadSheet
        Get
            Return _RndvScIiSpreadSheet
        End Get
        Set(value As ICollection(Of RndvScIiSpreadSheet))
            _RndvScIiSpreadSheet = value
        End Set
    End Property

    Public Overridable Property RndvScIiDc As ICollection(Of RndvScIiDc)

#End Region

    Public Overrides Function ToString() As String
        ' The text form comes from RnDConnection.GetStringFunction applied to this instance.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

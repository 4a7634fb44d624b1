' Represents one info field row tagged as ObjectType.EnquiryInfoField, with its value, display
' settings, flags, lifecycle and audit data. Enum-typed flags are stored as description strings in
' the obsolete-marked *_STR properties and converted by EdmFunctions on each read. The short
' description, value and display title are localizable: while no language delegate is set, they
' read and write the *_MAIN columns directly. Once a delegate is assigned, writes go to it along
' with the property's cached metadata, and reads come from the computed copies. The language rows,
' access rights and other child rows live in collections created by the constructor, and the
' lookup pointer and format are read through the related RndvIe.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<ObjectType(ObjectType.EnquiryInfoField, 14)>
<HistoryTable(GetType(RndvEnIcHs))>
<HistoryDetails(GetType(RndvEnIiHsDetails))>
Public Class RndvEnIi
    Inherits BaseEntity
    Implements IEventRules
    Implements IInfoFieldEntity
    Implements IEntityWithAccessRights
    Implements IHasLocalizableValue
    Implements IEntityWithLifecycle
    Implements IAuditable
    Implements IhasAuditableEntity
    Implements IDeactivatableEntity
    Implements IstatusChangingEntity

    ''' <summary>
    ''' This property is not stored on this row, and both accessors go straight to RndvIe without a
    ''' null check. RndvIe must therefore be loaded or attached first, or access throws a
    ''' NullReferenceException.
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
    ''' The four child collections are created up front so that AttachLanguageEntity, LanguageView
    ''' and AccessRights work on a new, unloaded entity.
    ''' </summary>
    Sub New()
        Me.RndvEnIiAc = New HashSet(Of RndvEnIiAc)
        Me.RndvEnIiLang = New HashSet(Of RndvEnIiLang)
        Me.RndvEnIiPs = New HashSet(Of RndvEnIiPs)
        Me.RndvEnIiComp = New HashSet(Of RndvEnIiComp)
    End Sub

    <IgnoreTrack>
    Public Property II_SHORT_DESC() As String Implements IInfoFieldEntity.II_SHORT_DESC
        Get
            ' With a language delegate present, the getter returns the computed copy, which the
            ' setter keeps equal to the last value written. Without a delegate, it reads the
            ' stored main column.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return II_SHORT_DESC_COMPUTED
            Else
                Return II_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            ' Blank or whitespace-only input is stored as Nothing, so "  " and Nothing end up
            ' identical.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' The metadata entry is found by name with Single. That call throws if the cache
                ' for RndvEnIi has no entry named II_SHORT_DESC, or has more than one.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEnIi)).Single(Function(x) x.Name = NameOf(II_SHORT_DESC)), value, Me)
            Else
                II_SHORT_DESC_MAIN = value
            End If
            ' The computed copy is set in both branches, so a later read in delegate mode returns
            ' exactly what was just written.
            II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' This initializer runs while _IIVALUE_COMPUTED is still Nothing, so the value starts as
    ''' Nothing. After that, both the IIVALUE_COMPUTED setter and the VALUE setter refresh it, and
    ''' VALUE reads only this copy while a delegate is set.
    ''' </summary>
    Private Property IIVALUE_COMPUTED_TEMP() As String = IIVALUE_COMPUTED

    ' The IIVALUE column under its own name; VALUE reads and writes it.
    Public Property IIVALUE As String
        Get
            Return VALUE
        End Get
        Set(value As String)
            VALUE = value
        End Set
    End Property
    <IgnoreTrack>
    Public Property VALUE() As String Implements IInfoFieldEntity.IIVALUE, IHasLocalizableValue.VALUE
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
                ' The metadata is looked up under the interface member's name, "IIVALUE", not
                ' "VALUE", so the cache entry must carry that name.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEnIi)).Single(Function(x) x.Name = NameOf(IInfoFieldEntity.IIVALUE)), value, Me)
            Else
                IIVALUE_MAIN = value
            End If
            ' Unlike II_SHORT_DESC and DSP_TITLE, this setter updates only IIVALUE_COMPUTED_TEMP
            ' and leaves IIVALUE_COMPUTED unchanged. After a write, the two can therefore differ.
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    <IgnoreTrack>
    Public Property DSP_TITLE() As String Implements IInfoFieldEntity.DSP_TITLE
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
                ' DSP_TITLE follows the same two-mode pattern, keyed as "DSP_TITLE" in the
                ' metadata cache.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvEnIi)).Single(Function(x) x.Name = NameOf(DSP_TITLE)), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If
            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private ReadOnly Property Format As String Implements IEntityWithFormat.Format
        Get
            ' When no RndvIe is attached, this returns an empty string instead of failing, unlike
            ' LOOK_UP_PTR_IE.
            Return If(RndvIe IsNot Nothing, RndvIe.FORMAT, String.Empty)
        End Get
    End Property

    Private _AddLanguageInstanceDelegate As AddLanguageInstance

    ''' <summary>
    ''' This delegate switches the localizable properties between modes. Nothing means they use the
    ''' main columns directly; any other value means writes are routed through it and reads use the
    ''' computed copies.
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

    Friend ReadOnly Property LanguageView() As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' ToList builds a new list on every call, so adding to or removing from the result
            ' does not change RndvEnIiLang. New language rows go through AttachLanguageEntity
            ' instead.
            Return RndvEnIiLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' A Nothing argument is ignored. Any other object must really be a RndvEnIiLang, or
        ' DirectCast throws InvalidCastException.
        If aLangEntity IsNot Nothing Then
            RndvEnIiLang.Add(DirectCast(aLangEntity, RndvEnIiLang))
        End If
    End Sub

    ''' <summary>
    ''' The EntityKey orders 1, 2, 3 and 7 make EN, IC, ICNODE and IINODE the key parts. II carries
    ''' no key attribute.
    ''' </summary>
    <EntityKey(1)>
    Public Property EN As Decimal
    <EntityKey(2)>
    Public Property IC As Decimal Implements IInfoFieldEntity.IC
    <EntityKey(3)>
    Public Property ICNODE As Decimal
    Public Property II As Decimal Implements IInfoFieldEntity.II

    Private _II_SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' The obsolete *_COMPUTED and *_MAIN properties hold the stored values behind the localizable
    ''' properties. Their setters are protected, so outside code writes through II_SHORT_DESC, VALUE
    ''' or DSP_TITLE instead.
    ''' </summary>
    <Obsolete> Public Property II_SHORT_DESC_COMPUTED As String
        Get
            Return _II_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _II_SHORT_DESC_MAIN As String
    <Obsolete> Public Property II_SHORT_DESC_MAIN As String
        Get
            Return _II_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _II_SHORT_DESC_MAIN = value
        End Set
    End Property

    <EntityKey(7)>
    Public Property IINODE As Decimal
    Public Property IE_VERSION As Decimal? Implements IInfoFieldEntity.IE_VERSION

    Private _IIVALUE_COMPUTED As String
    <Obsolete> Public Property IIVALUE_COMPUTED As String
        Get
            Return _IIVALUE_COMPUTED
        End Get
        Protected Set(value As String)
            _IIVALUE_COMPUTED = value
            ' Keeping the temporary copy in sync here means a value loaded into IIVALUE_COMPUTED
            ' becomes what VALUE returns in delegate mode.
            IIVALUE_COMPUTED_TEMP = value
        End Set
    End Property

    Private _IIVALUE_MAIN As String
    <Obsolete> Public Property IIVALUE_MAIN As String
        Get
            Return _IIVALUE_MAIN
        End Get
        Protected Set(value As String)
            _IIVALUE_MAIN = value
        End Set
    End Property

    Public Property POS_X As Decimal Implements IInfoFieldEntity.POS_X
    Public Property POS_Y As Decimal Implements IInfoFieldEntity.POS_Y

    Private _IS_PROTECTED_STR As String
    <Obsolete> Public Property IS_PROTECTED_STR As String
        Get
            Return _IS_PROTECTED_STR
        End Get
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' The flag is persisted as the enum's description text in IS_PROTECTED_STR and parsed back by
    ''' EdmFunctions on every read. MANDATORY, HIDDEN, DSP_TP, LOG_HS, ALLOW_MODIFY, ACTIVE,
    ''' COMMENT_REQUIRED and AR use the same string-backed pattern, each with its own converter.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState Implements IInfoFieldEntity.IS_PROTECTED
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription
        End Set
    End Property

    Private _MANDATORY_STR As String
    <Obsolete> Public Property MANDATORY_STR As String
        Get
            Return _MANDATORY_STR
        End Get
        Protected Set(value As String)
            _MANDATORY_STR = value
        End Set
    End Property

    Public Property MANDATORY As ThreeState Implements IInfoFieldEntity.MANDATORY
        Get
            Return EdmFunctions.ConvertThreeState(MANDATORY_STR)
        End Get
        Set(value As ThreeState)
            MANDATORY_STR = value.GetDescription
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete> Public Property HIDDEN_STR As String
        Get
            Return _HIDDEN_STR
        End Get
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
    End Property

    Public Property HIDDEN As ThreeState Implements IInfoFieldEntity.HIDDEN
        Get
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
        End Set
    End Property

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete> Public Property DSP_TITLE_COMPUTED As String
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
    End Property

    Private _DSP_TITLE_MAIN As String
    <Obsolete> Public Property DSP_TITLE_MAIN As String
        Get
            Return _DSP_TITLE_MAIN
        End Get
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
    End Property

    Public Property DSP_LEN As Decimal Implements IInfoFieldEntity.DSP_LEN

    Private _DSP_TP_STR As String
    <Obsolete> Public Property DSP_TP_STR As String
        Get
            Return _DSP_TP_STR
        End Get
        Protected Set(value As String)
            _DSP_TP_STR = value
        End Set
    End Property

    Public Property DSP_TP As DisplayType Implements IInfoFieldEntity.DSP_TP
        Get
            ' DSP_TP is parsed with ConvertDisplayType rather than the ThreeState or NullableBool
            ' converters used by the flags above.
            Return EdmFunctions.ConvertDisplayType(DSP_TP_STR)
        End Get
        Set(value As DisplayType)
            DSP_TP_STR = value.GetDescription
        End Set
    End Property

    Public Property DSP_ROWS As Decimal Implements IInfoFieldEntity.DSP_ROWS
    Public Property II_CLASS As String Implements IInfoFieldEntity.II_CLASS

    Private _LOG_HS_STR As String
    <Obsolete> Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS As NullableBool Implements IInfoFieldEntity.LOG_HS
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete> Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            ' ALLOW_MODIFY is part of the lifecycle contract, like LC, LC_VERSION and SS below,
            ' not of the info field contract.
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete> Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Private _COMMENT_REQUIRED_STR As String
    <Obsolete> Public Property COMMENT_REQUIRED_STR As String
        Get
            Return _COMMENT_REQUIRED_STR
        End Get
        Protected Set(value As String)
            _COMMENT_REQUIRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' This property has no Implements clause, so, unlike the other flags, it is reachable only
    ''' through RndvEnIi itself.
    ''' </summary>
    Public Property COMMENT_REQUIRED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(COMMENT_REQUIRED_STR)
        End Get
        Set(value As NullableBool)
            COMMENT_REQUIRED_STR = value.GetDescription
        End Set
    End Property

    Public Property CALC_FORMULA As String
    Public Property IIVALUEF As Double? Implements IInfoFieldEntity.IIVALUEF
    Public Property IDENTIFIER As String

    Private _AR_STR As String
    <Obsolete> Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' AR fulfils IEntityWithAccessRights.AccessRight under a different name and is stored as text
    ''' in AR_STR.
    ''' </summary>
    Public Property AR As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            ' Like LanguageView, this returns a fresh list copy of RndvEnIiAc on each call, so
            ' changes to it are not kept.
            Return RndvEnIiAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            ' The list is created on first read and reused afterwards, so callers always receive
            ' the same non-null list and can append evaluation steps to it.
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property
    Protected mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    Private Property mWHAT As String
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once mWHAT holds the description of What.Restricted, every later assignment is
            ' silently dropped, including one that tries to clear it.
            If mWHAT <> Global.RnD.Common.Enums.What.Restricted.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION
    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ
    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ
    ''' <summary>
    ''' History recording is on by default for every new instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    Public ReadOnly Property AuditableEntity As IAuditable Implements IhasAuditableEntity.AuditableEntity
        Get
            ' The entity serves as its own auditable entity, so audit fields are read and written
            ' on this same object.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The Overridable navigation properties let Entity Framework substitute proxies that load
    ''' related rows on access.
    ''' </summary>
    <AccessRightObject()>
    Public Overridable Property RndvEnIiAc As ICollection(Of RndvEnIiAc)

    Public Overridable Property RndvEnIiLang As ICollection(Of RndvEnIiLang)

    Public Overridable Property RndvEnIc As RndvEnIc

    Public Overridable Property RndvEnIiPs As ICollection(Of RndvEnIiPs)

    <ConfigurationalObject()>
    Public Overridable Property RndvIe As RndvIe
    Public Overridable Property RndvEnIiComp As ICollection(Of RndvEnIiComp)

    Public Overrides Function ToString() As String
        ' The text form is built entirely by RnDConnection.GetStringFunction from this entity.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

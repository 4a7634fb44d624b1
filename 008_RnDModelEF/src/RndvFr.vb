' Defines a versioned configuration entity whose public properties map database columns and
' related entity collections. ID and VERSION are aliases over the same backing fields as FR and
' FR_VERSION, and SHORT_DESC is an alias for FR_VALUE. Each enum-typed flag is stored in an
' obsolete string column: setters write the enum's description text, and getters convert that text
' back through EdmFunctions. DESCRIPTION is routed either to a language-instance delegate or to
' the main column, depending on whether that delegate has been assigned. WHAT is locked once it
' holds the Create description.
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.History
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports RnD.Common.MetaData
Imports RnD.Common

''' <summary>
''' The history attributes name the types that hold this entity's history rows and history detail
''' rows.
''' </summary>
<Attributes.ObjectType(RnD.Common.Enums.ObjectType.Frame, 20), HistoryTable(GetType(RndvFrHs)), HistoryDetails(GetType(RndvFrHsDetails))>
Public Class RndvFr
    Inherits BaseEntity
    Implements IHasDescriptions, IEntityWithAccessRights, IHasLanguageEntity, IEntityWithLifecycle, _
        IAuditable, IHasAuditableEntity, IEntityWithAttributes, IConfigurationalEntityWithVersioning, IDeactivatableEntity, _
        ITransferableEntityWithVersioning, IHasSequence, IEntityWithEffectiveDates, IConfEntityWithNumericId, IEntityWithContext, _
        IStatusChangingEntity, IStatusChangingConfigurationEntity, IAssignableToWorkspace, _
        IEntityWithLastComment

    ''' <summary>
    ''' Stays Nothing until LifeCycleEvaluationPath is first read, which creates it.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

    ''' <summary>
    ''' Backing field for UpdateLanguageInstanceDelegate; whether it is Nothing decides how
    ''' DESCRIPTION reads and writes.
    ''' </summary>
    Private _AddLanguageInstanceDelegate As AddLanguageInstance
    ''' <summary>
    ''' Shared by FR and ID, so setting either one changes both.
    ''' </summary>
    Private _FR As Decimal
    Public Property FR As Decimal
        Get
            Return _FR
        End Get
        Set(value As Decimal)
            _FR = value
        End Set
    End Property
    ''' <summary>
    ''' Shared by FR_VERSION and VERSION, so the two always hold the same value.
    ''' </summary>
    Private _FR_VERSION As Decimal
    Public Property FR_VERSION As Decimal
        Get
            Return _FR_VERSION
        End Get
        Set(value As Decimal)
            _FR_VERSION = value
        End Set
    End Property
    ''' <summary>
    ''' Raw backing values for the obsolete string columns; the typed wrapper properties convert to
    ''' and from them.
    ''' </summary>
    Private _DESCRIPTION_COMPUTED As String
    Private _DESCRIPTION_MAIN As String
    Private _ALLOW_MODIFY_STR As String
    Private _ACTIVE_STR As String
    Private _INHERIT_AU_STR As String
    Private _AR_STR As String
    Private _LOG_HS_STR As String
    Private _ALLOW_ANY_IP_STR As String
    Private _TRANSFERRED_STR As String

    ''' <summary>
    ''' Starts every collection navigation empty so that Add calls such as AttachLanguageEntity do
    ''' not hit Nothing; single-reference navigations stay Nothing.
    ''' </summary>
    Public Sub New()
        Me.RndvSp = New HashSet(Of RndvSp)
        Me.RndvFrIp = New HashSet(Of RndvFrIp)
        Me.RndvFrAu = New HashSet(Of RndvFrAu)
        Me.RndvFrAc = New HashSet(Of RndvFrAc)
        Me.RndvFrLang = New HashSet(Of RndvFrLang)
        Me.RndvEn = New HashSet(Of RndvEn)
    End Sub

    ''' <summary>
    ''' Reads and writes FR_VALUE, so filtering or setting either name affects the same value.
    ''' </summary>
    <Filterable>
    Public Property SHORT_DESC() As String Implements IHasDescriptions.SHORT_DESC
        Get
            Return FR_VALUE
        End Get
        Set(ByVal value As String)
            FR_VALUE = value
        End Set
    End Property

    ''' <summary>
    ''' Reachable only through the interface; it goes through AR, which stores its value in AR_STR.
    ''' </summary>
    Private Property AccessRight() As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(ByVal value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list on each call, so adding to the result does not change RndvFrAc.
    ''' </summary>
    Private ReadOnly Property AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvFrAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

#Region "language"
#Region "language helper properties"
    Public Property DESCRIPTION() As String Implements IHasDescriptions.DESCRIPTION
        Get
            ' With a delegate assigned, the getter returns the value most recently passed to the
            ' setter rather than DESCRIPTION_MAIN.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' using the language view is completly messed up.
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(ByVal value As String)
            ' Empty and whitespace-only input is stored as Nothing, so "" and "   " end up the
            ' same as null.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws InvalidOperationException unless the localizable properties for
                ' "RndvFr" contain exactly one entry named DESCRIPTION.
                UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvFr").Single(Function(x)
                                                                                                                       Return x.Name = "DESCRIPTION"
                                                                                                                   End Function), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            ' Set in both branches so the delegate-mode getter returns what was just written; in
            ' the other mode the getter keeps reading DESCRIPTION_MAIN.
            DESCRIPTION_COMPUTED = value
        End Set
    End Property


    <IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate
        Get
            Return _AddLanguageInstanceDelegate
        End Get
        Set(ByVal value As AddLanguageInstance)
            _AddLanguageInstanceDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh list from RndvFrLang on each read; use AttachLanguageEntity to add entries
    ''' that persist.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvFrLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Ignores Nothing. A non-null argument is converted to RndvFrLang when it is added, so an
    ''' ILanguageEntity of any other type fails that conversion.
    ''' </summary>
    Friend Sub AttachLanguageEntity(ByVal aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvFrLang.Add(aLangEntity)
        End If
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' ID and VERSION both carry EntityKey positions, so a row is identified by its number together
    ''' with its version.
    ''' </summary>
    <EntityKey(1)>
    Public Property ID As Decimal Implements IConfEntityWithNumericId.ID
        Get
            Return _FR
        End Get
        Set(ByVal value As Decimal)
            _FR = value
        End Set
    End Property

    <Filterable>
    Public Property FR_VALUE As String

    <EntityKey(3), Filterable>
    Public Property VERSION As Decimal Implements IConfigurationalEntityWithVersioning.VERSION
        Get
            Return _FR_VERSION
        End Get
        Set(ByVal value As Decimal)
            _FR_VERSION = value
        End Set
    End Property

    Public Property CONTEXT As Decimal Implements IEntityWithContext.CONTEXT

    Public Property EFFECTIVE_FROM As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_FROM

    Public Property EFFECTIVE_TILL As DateTimeOffset? Implements IEntityWithEffectiveDates.EFFECTIVE_TILL

    ''' <summary>
    ''' The setter is Protected; outside code changes this value only by setting DESCRIPTION.
    ''' </summary>
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(ByVal value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    <Filterable>
    Public Property CREATED_BY As Decimal?

    <Filterable>
    Public Property CREATED_ON As DateTimeOffset?

    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Get
            Return _ALLOW_MODIFY_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_MODIFY_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Stores GetDescription(value) in ALLOW_MODIFY_STR, and the getter converts that string back
    ''' with EdmFunctions.ConvertAllowModify, so the column holds text rather than the enum number.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return EdmFunctions.ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(ByVal value As AllowModify)
            ALLOW_MODIFY_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete>
    Public Property ACTIVE_STR As String
        Get
            Return _ACTIVE_STR
        End Get
        Protected Set(ByVal value As String)
            _ACTIVE_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same string round trip as ALLOW_MODIFY, using the NullableBool converter on ACTIVE_STR.
    ''' </summary>
    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(ByVal value As NullableBool)
            ACTIVE_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Filterable>
    Public Property STYPE As Decimal?

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IStatusChangingEntity.SS

    <Obsolete>
    Public Property INHERIT_AU_STR As String
        Get
            Return _INHERIT_AU_STR
        End Get
        Protected Set(ByVal value As String)
            _INHERIT_AU_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Three-state value kept in INHERIT_AU_STR and parsed with ConvertThreeState.
    ''' </summary>
    Public Property INHERIT_AU As ThreeState Implements IEntityWithAttributes.INHERIT_AU
        Get
            Return EdmFunctions.ConvertThreeState(INHERIT_AU_STR)
        End Get
        Set(ByVal value As ThreeState)
            INHERIT_AU_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete>
    Public Property AR_STR As String
        Get
            Return _AR_STR
        End Get
        Protected Set(ByVal value As String)
            _AR_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed privately to the access-rights interface through AccessRight; it is persisted in
    ''' AR_STR.
    ''' </summary>
    Public Property AR As AccessRight
        Get
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(ByVal value As AccessRight)
            AR_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    <Obsolete>
    Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(ByVal value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool string round trip, kept in LOG_HS_STR.
    ''' </summary>
    Public Property LOG_HS As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(ByVal value As NullableBool)
            LOG_HS_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property SP_LC As Decimal?

    Public Property SP_LC_VERSION As Decimal?

    <Obsolete>
    Public Property ALLOW_ANY_IP_STR As String
        Get
            Return _ALLOW_ANY_IP_STR
        End Get
        Protected Set(ByVal value As String)
            _ALLOW_ANY_IP_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool string round trip, kept in ALLOW_ANY_IP_STR.
    ''' </summary>
    Public Property ALLOW_ANY_IP As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(ALLOW_ANY_IP_STR)
        End Get
        Set(ByVal value As NullableBool)
            ALLOW_ANY_IP_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Public Property IMG_LINK As String

    <Obsolete>
    Public Property TRANSFERRED_STR As String
        Get
            Return _TRANSFERRED_STR
        End Get
        Protected Set(ByVal value As String)
            _TRANSFERRED_STR = value
        End Set
    End Property

    ''' <summary>
    ''' Same NullableBool string round trip, kept in TRANSFERRED_STR.
    ''' </summary>
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntityWithVersioning.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(ByVal value As NullableBool)
            TRANSFERRED_STR = EnumExtensions.GetDescription(value)
        End Set
    End Property

    ''' <summary>
    ''' Creates the list lazily and then returns the same instance on every call, so entries
    ''' appended by callers stay on the entity.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
            If mLifeCycleEvaluationPath Is Nothing Then
                mLifeCycleEvaluationPath = New List(Of Decimal?)
            End If
            Return mLifeCycleEvaluationPath
        End Get
    End Property

    Private Property mWHAT As String

    ''' <summary>
    ''' Once WHAT holds the Create description, later sets are ignored. For example, setting Create
    ''' and then another value leaves Create in place.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(ByVal value As String)
            ' mWHAT starts as Nothing, which VB compares like an empty string, so the first
            ' assignment goes through.
            If mWHAT <> EnumExtensions.GetDescription(RnD.Common.Enums.What.Create) Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Defaults to True, so history is recorded unless a caller turns it off.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' Returns the entity itself, so audit fields are read directly from this object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Navigation properties are Overridable so Entity Framework can create proxies that load them
    ''' lazily.
    ''' </summary>
    Public Overridable Property RndvSp As ICollection(Of RndvSp)

    Public Overridable Property RndvStype As RndvStype

    Public Overridable Property RndvFrIp As ICollection(Of RndvFrIp)

    Public Overridable Property RndvFrAu As ICollection(Of RndvFrAu)

    ''' <summary>
    ''' Source collection for the AccessRights interface property.
    ''' </summary>
    <AccessRightObject, ConfigurationalAccessRightObject>
    Public Overridable Property RndvFrAc As ICollection(Of RndvFrAc)

    Public Overridable Property RndvFrLang As ICollection(Of RndvFrLang)

    Public Overridable Property RndvSs As RndvSs

    Public Overridable Property RndvLc As RndvLc

    Public Overridable Property RndvContext As RndvContext

    Public Overridable Property RndvEn As ICollection(Of RndvEn)

    ''' <summary>
    ''' Delegates the text representation to RnDConnection.GetStringFunction.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

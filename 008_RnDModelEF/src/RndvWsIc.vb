' Defines the Entity Framework entity for an info card placed on a worksheet, keyed by WS, IC and
' ICNODE. It implements many shared interfaces mostly by forwarding their members to its own
' properties. The localizable texts (short description, description, display title) are each held
' twice, as a main value and a computed value. The language delegate, when one is set, decides
' which value is read and whether a write goes to the language rows instead of the main column.
' Flag-like values are stored as strings and converted to and from enums on every access through
' EdmFunctions and GetDescription. Navigation properties tie the card to its worksheet, lifecycle,
' status, parent view RndvIp and its access-right, language and item collections.
Imports System.Reflection
Imports System.Xml.Serialization
Imports EntityFramework.Extensions
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

''' <summary>
''' Registers the entity as the worksheet info card object type and names the history and
''' history-detail entity types that hold its audit trail.
''' </summary>
<ObjectType(ObjectType.WorksheetInfoCard, 81)>
<HistoryTable(GetType(RndvWsIcHs))>
<HistoryDetails(GetType(RndvWsIcHsDetails))>
Public Class RndvWsIc
    Inherits BaseEntity
    Implements Common.Interfaces.IEventRules, Common.Interfaces.IInfoCardEntity, Common.Interfaces.IUiSynchronizable, Common.Interfaces.IEntityWithAccessRights, Common.Interfaces.IHasLanguageEntity, Common.Interfaces.IHasOverridableLanguageEntity, Common.Interfaces.IHasParentLanguageEntity, Common.Interfaces.IHasNodeNumber, Common.Interfaces.IEntityWithLifecycle, Common.History.IAuditable, Common.Interfaces.IHasAuditableEntity, Common.Interfaces.IDeactivatableEntity, Common.Interfaces.IStatusChangingEntity, Common.Interfaces.IEntityWithLastComment

    ''' <summary>
    ''' Backing list for LifeCycleEvaluationPath; left as Nothing until first read so entities that
    ''' never evaluate a lifecycle carry no list.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?)

    ''' <summary>
    ''' History is switched on for every new instance; audit code reading EnableHistory sees True
    ''' unless a caller turns it off afterwards.
    ''' </summary>
    Public Sub New()
        mLifeCycleEvaluationPath = Nothing
        EnableHistory = True

        ' Starts each child collection as an empty set, so code can add to or enumerate a new
        ' entity's children before any of them are loaded.
        Me.RndvWsIcAc = New HashSet(Of RndvWsIcAc)
        Me.RndvWsIcAu = New HashSet(Of RndvWsIcAu)
        Me.RndvWsIi = New HashSet(Of RndvWsIi)
        Me.RndvWsIcLang = New HashSet(Of RndvWsIcLang)
    End Sub

    ''' <summary>
    ''' The explicit IInfoCardEntity members below are private and only forward to the public
    ''' properties of the same name, so reading or writing through the interface runs the same
    ''' localization and enum conversion logic.
    ''' </summary>
    Private Property IInfoCardEntity_DESCRIPTION As String Implements Common.Interfaces.IInfoCardEntity.DESCRIPTION
        Get
            Return DESCRIPTION
        End Get
        Set(value As String)
            DESCRIPTION = value
        End Set
    End Property

    Private Property IInfoCardEntity_DSP_TITLE As String Implements Common.Interfaces.IInfoCardEntity.DSP_TITLE
        Get
            Return DSP_TITLE
        End Get
        Set(value As String)
            DSP_TITLE = value
        End Set
    End Property

    Private Property IInfoCardEntity_IC_SHORT_DESC As String Implements Common.Interfaces.IInfoCardEntity.IC_SHORT_DESC
        Get
            Return IC_SHORT_DESC
        End Get
        Set(value As String)
            IC_SHORT_DESC = value
        End Set
    End Property

    Private Property IInfoCardEntity_LOG_HS As NullableBool Implements Common.Interfaces.IInfoCardEntity.LOG_HS
        Get
            Return LOG_HS
        End Get
        Set(value As NullableBool)
            LOG_HS = value
        End Set
    End Property

    Private Property IInfoCardEntity_MANUALLY_ADDED As NullableBool Implements Common.Interfaces.IInfoCardEntity.MANUALLY_ADDED
        Get
            Return MANUALLY_ADDED
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED = value
        End Set
    End Property

    Private Property IInfoCardEntity_HIDDEN As ThreeState Implements Common.Interfaces.IInfoCardEntity.HIDDEN
        Get
            Return HIDDEN
        End Get
        Set(value As ThreeState)
            HIDDEN = value
        End Set
    End Property

    Private Property IInfoCardEntity_IS_PROTECTED As ThreeState Implements Common.Interfaces.IInfoCardEntity.IS_PROTECTED
        Get
            Return IS_PROTECTED
        End Get
        Set(value As ThreeState)
            IS_PROTECTED = value
        End Set
    End Property

    ''' <summary>
    ''' The window size members forward to the plain WINSIZE_Y and WINSIZE_X columns without any
    ''' conversion.
    ''' </summary>
    Private Property IInfoCardEntity_WINSIZE_Y As Decimal Implements Common.Interfaces.IInfoCardEntity.WINSIZE_Y
        Get
            Return WINSIZE_Y
        End Get
        Set(value As Decimal)
            WINSIZE_Y = Value
        End Set
    End Property

    Private Property IInfoCardEntity_WINSIZE_X As Decimal Implements Common.Interfaces.IInfoCardEntity.WINSIZE_X
        Get
            Return WINSIZE_X
        End Get
        Set(value As Decimal)
            WINSIZE_X = Value
        End Set
    End Property

    Private Property IInfoCardEntity_IC_CLASS As String Implements Common.Interfaces.IInfoCardEntity.IC_CLASS
        Get
            Return IC_CLASS
        End Get
        Set(value As String)
            IC_CLASS = value
        End Set
    End Property

    ''' <summary>
    ''' This entity has no execution dates: the interface getter always yields Nothing and any value
    ''' set through the interface is discarded.
    ''' </summary>
    Private Property IInfoCardEntity_EXEC_START_DATE As Nullable(Of DateTimeOffset) Implements Common.Interfaces.IInfoCardEntity.EXEC_START_DATE
        Get
            Return Nothing
        End Get
        Set(value As Nullable(Of DateTimeOffset))
        End Set
    End Property

    Private Property IInfoCardEntity_EXEC_END_DATE As Nullable(Of DateTimeOffset) Implements Common.Interfaces.IInfoCardEntity.EXEC_END_DATE
        Get
            Return Nothing

        End Get
        Set(value As Nullable(Of DateTimeOffset))
        End Set
    End Property

    ''' <summary>
    ''' Access right goes through AR, so the interface sees the enum parsed from AR_STR and writes
    ''' back its description string.
    ''' </summary>
    Private Property IEntityWithAccessRights_AccessRight As AccessRight Implements IEntityWithAccessRights.AccessRight
        Get
            Return AR
        End Get
        Set(value As AccessRight)
            AR = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list each time; adding to or removing from the returned list does not change
    ''' RndvWsIcAc.
    ''' </summary>
    Private ReadOnly Property IEntityWithAccessRights_AccessRights As System.Collections.Generic.IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return Me.RndvWsIcAc.Cast(Of IAccessRightEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' The parent view used for language inheritance is the configurational RndvIp navigation; it
    ''' is Nothing when that relation is not loaded or not set.
    ''' </summary>
    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return Me.RndvIp
        End Get
    End Property


#Region "ILanguageEntity"

    ''' <summary>
    ''' Maps each localizable property of RndvWsIcLang to its counterpart on RndvIpLang;
    ''' IC_SHORT_DESC pairs with SHORT_DESC because the parent uses a different name. The cache is
    ''' keyed by the runtime type name, and the dictionary argument is built on every call even when
    ''' an entry already exists under that key.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements Common.Interfaces.IHasParentLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(
                Me.GetType.Name,
                New Dictionary(Of PropertyInfo, PropertyInfo) From {
                    {GetType(RndvWsIcLang).GetProperty("IC_SHORT_DESC"), GetType(RndvIpLang).GetProperty("SHORT_DESC")},
                    {GetType(RndvWsIcLang).GetProperty("DESCRIPTION"), GetType(RndvIpLang).GetProperty("DESCRIPTION")},
                    {GetType(RndvWsIcLang).GetProperty("DSP_TITLE"), GetType(RndvIpLang).GetProperty("DSP_TITLE")}
                    }
                )
        End Get
    End Property

    <IgnoreTrack>
    Public Property IC_SHORT_DESC As String
        Get
            'Reading the current values for the property
            If _AddLanguageInstanceDelegate Is Nothing Then
                ' With no language delegate, reads come from the main column; once a delegate is
                ' set, reads return the computed value, which the setter below keeps in step.
                Return IC_SHORT_DESC_MAIN
            Else
                Return IC_SHORT_DESC_COMPUTED
            End If
        End Get
        Set(ByVal value As String)
            ' Blank or whitespace-only input is stored as Nothing, so "   " and "" both clear the
            ' value.
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            ' With a delegate set, the value is handed to the language infrastructure together
            ' with the PropertyInfo for IC_SHORT_DESC, and the main column is left untouched.
            ' Single throws unless the cached list for "RndvWsIc" holds exactly one property with
            ' that name.
            If _AddLanguageInstanceDelegate IsNot Nothing Then
                _AddLanguageInstanceDelegate(LanguageMetadataCache.LocalizableProperties("RndvWsIc").Single(Function(x) x.Name = "IC_SHORT_DESC"), value, Me)
            Else
                IC_SHORT_DESC_MAIN = value
            End If

            ' The computed value is always updated, so a later read returns what was just set
            ' whichever branch ran.
            IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same main/computed pattern as IC_SHORT_DESC. For example, setting " " stores
    ''' Nothing in DESCRIPTION_MAIN and DESCRIPTION_COMPUTED when no delegate is set.
    ''' </summary>
    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            'Reading the current values for the property
            If _AddLanguageInstanceDelegate Is Nothing Then
                Return DESCRIPTION_MAIN
            Else
                Return DESCRIPTION_COMPUTED
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If _AddLanguageInstanceDelegate IsNot Nothing Then
                _AddLanguageInstanceDelegate(LanguageMetadataCache.LocalizableProperties("RndvWsIc").Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If

            DESCRIPTION_COMPUTED = value
        End Set
    End Property


    ''' <summary>
    ''' Set by the language infrastructure for properties that may take an overriding value from
    ''' another view, such as DSP_TITLE below.
    ''' </summary>
    Friend Property OverridableParentView As IHasLanguageEntity Implements Common.Interfaces.IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' Marked as overridable under the name DSP_TITLE; otherwise it follows the same main/computed
    ''' pattern as the other localized texts.
    ''' </summary>
    <CanBeOverriden("DSP_TITLE")>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            'Reading the current values for the property
            If _AddLanguageInstanceDelegate Is Nothing Then
                Return DSP_TITLE_MAIN
            Else
                Return DSP_TITLE_COMPUTED
            End If
        End Get
        Set(ByVal value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If

            If _AddLanguageInstanceDelegate IsNot Nothing Then
                _AddLanguageInstanceDelegate(LanguageMetadataCache.LocalizableProperties("RndvWsIc").Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If

            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Its backing field _AddLanguageInstanceDelegate is the switch tested in the localized getters
    ''' and setters. It is excluded from serialization, so a deserialized copy reads the main
    ''' columns until a delegate is assigned again.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements Common.Interfaces.IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Like AccessRights, this is a fresh list built from RndvWsIcLang, so changes to it do not
    ''' reach the collection.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.LanguageView
        Get
            Return Me.RndvWsIcLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Nothing is ignored. The argument is converted to RndvWsIcLang when added, so another
    ''' ILanguageEntity type raises a cast error.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements Common.Interfaces.IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity Is Nothing Then
            Return
        End If
        Me.RndvWsIcLang.Add(aLangEntity)
    End Sub
#End Region

#Region "IHasNodeNumber"
    ''' <summary>
    ''' NodeNumber is an alias for ICNODE, which is also the third key part, so setting it changes
    ''' the entity's key.
    ''' </summary>
    Public Property NodeNumber As Decimal Implements Common.Interfaces.IHasNodeNumber.NodeNumber
        Get
            Return ICNODE
        End Get
        Set(value As Decimal)
            ICNODE = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The EntityKey numbers order the composite key: WS first, then IC, then ICNODE.
    ''' </summary>
    <EntityKey(1)>
    Public Property WS As Decimal


    <EntityKey(2)>
    Public Property IC As Decimal

    Private _IC_SHORT_DESC_COMPUTED As String

    ''' <summary>
    ''' The _COMPUTED and _MAIN storage properties have protected setters, so code outside the class
    ''' changes them only through IC_SHORT_DESC, DESCRIPTION and DSP_TITLE.
    ''' </summary>
    <Obsolete>
    Public Property IC_SHORT_DESC_COMPUTED As String
        Get
            Return _IC_SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _IC_SHORT_DESC_MAIN As String

    <Obsolete>
    Public Property IC_SHORT_DESC_MAIN As String
        Get
            Return _IC_SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _IC_SHORT_DESC_MAIN = value
        End Set
    End Property

    <EntityKey(5)>
    Public Property ICNODE As Decimal

    Public Property IP_VERSION As Nullable(Of Decimal)

    Private _DESCRIPTION_COMPUTED As String

    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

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

    Public Property WINSIZE_X As Decimal

    Public Property WINSIZE_Y As Decimal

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
    ''' Typed view over IS_PROTECTED_STR; each read parses the stored string again, so a direct
    ''' change to the string is seen right away.
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            Return EdmFunctions.ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            ' Stores the enum's description text, which is the form ConvertThreeState reads back.
            IS_PROTECTED_STR = value.GetDescription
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
            Return EdmFunctions.ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
        End Set
    End Property

    Private _MANUALLY_ADDED_STR As String

    <Obsolete>
    Public Property MANUALLY_ADDED_STR As String
        Get
            Return _MANUALLY_ADDED_STR
        End Get
        Protected Set(value As String)
            _MANUALLY_ADDED_STR = value
        End Set
    End Property

    Public Property MANUALLY_ADDED As NullableBool
        Get
            Return EdmFunctions.ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED_STR = value.GetDescription
        End Set
    End Property

    Public Property NEXT_II As Nullable(Of Decimal)

    Public Property LAST_COMMENT As String Implements Common.Interfaces.IEntityWithLastComment.LAST_COMMENT

    Public Property IC_CLASS As String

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
    ''' The same string-backed enum pattern is used for LOG_HS, ALLOW_MODIFY, ACTIVE, AR and
    ''' FREQ_TP: only the _STR string is stored, and each setter writes the value's description for
    ''' the matching EdmFunctions converter to parse.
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
    ''' Exposed to lifecycle handling through IEntityWithLifecycle together with LC and LC_VERSION
    ''' below.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements Common.Interfaces.IEntityWithLifecycle.ALLOW_MODIFY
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

    Public Property ACTIVE As NullableBool Implements Common.Interfaces.IDeactivatableEntity.ACTIVE
        Get
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Lifecycle identifier and version shared with lifecycle handling; the RndvLc navigation below
    ''' links the card to that lifecycle.
    ''' </summary>
    Public Property LC As Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.LC

    Public Property LC_VERSION As Nullable(Of Decimal) Implements Common.Interfaces.IEntityWithLifecycle.LC_VERSION

    Public Property SS As Nullable(Of Decimal) Implements Common.Interfaces.IStatusChangingEntity.SS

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
            Return EdmFunctions.ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Public Property IMG_LINK As String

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

    Private _FREQ_TP_STR As String

    <Obsolete>
    Public Property FREQ_TP_STR As String
        Get
            Return _FREQ_TP_STR
        End Get
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
    End Property

    Public Property FREQ_TP As FrequencyType
        Get
            Return EdmFunctions.ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Created on first read and then reused, so callers that add to the returned list all write
    ''' into the same path stored on this entity.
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

    Public Property WHAT As String Implements Common.History.IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            ' Once WHAT holds the description of What.Habanero, later assignments are ignored and
            ' that value stays. Before then any value, including Nothing, is accepted.
            If Not mWHAT = Common.Enums.What.Habanero.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property


    Public Property WHAT_DESCRIPTION As String Implements Common.History.IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements Common.History.IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements Common.History.IAuditable.EV_SEQ

    Public Property EnableHistory As Boolean Implements Common.History.IAuditable.EnableHistory

    ''' <summary>
    ''' The entity records its own audit data, so it returns itself rather than a separate audit
    ''' object.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As Common.History.IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


    ''' <summary>
    ''' Navigation properties are Overridable so Entity Framework can substitute lazy-loading
    ''' proxies; the collections start empty from the constructor, while single references stay
    ''' Nothing until loaded or assigned.
    ''' </summary>
    Public Overridable Property RndvWs As RndvWs

    Public Overridable Property RndvLc As RndvLc


    ''' <summary>
    ''' Marked as the access-right collection; IEntityWithAccessRights_AccessRights reads from it.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvWsIcAc As ICollection(Of RndvWsIcAc)

    Public Overridable Property RndvWsIcAu As ICollection(Of RndvWsIcAu)

    Public Overridable Property RndvWsIi As ICollection(Of RndvWsIi)


    ''' <summary>
    ''' Marked as configurational; also serves as the parent view that supplies inherited language
    ''' values.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIp As RndvIp

    Public Overridable Property RndvWsIcLang As ICollection(Of RndvWsIcLang)


    Public Overridable Property RndvSs As RndvSs
    ''' <summary>
    ''' Text for the entity comes from RnDConnection.GetStringFunction applied to this instance.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class

' Represents one plate info card record as an entity keyed by PL, IC and ICNODE, and exposes it
' through many shared interfaces. Most interface members are private explicit implementations that
' forward to the public properties, so callers see one set of values by either route. Three text
' fields (IC_SHORT_DESC, DESCRIPTION, DSP_TITLE) switch between a main column and a language path
' depending on whether AddLanguageInstanceDelegate is set. Enum-valued fields are stored as
' description strings in `_STR` properties and converted on every read and write.
Imports System.Reflection
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Extensions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums

<ObjectType(ObjectType.PlateInfoCard, 34)>
<HistoryTable(GetType(RndvPlIcHs))>
<HistoryDetails(GetType(RndvPlIcHsDetails))>
Public Class RndvPlIc
    Inherits BaseEntity
    Implements IEventRules, IInfoCardEntity, IEntityWithAccessRights, IHasLanguageEntity, IHasOverridableLanguageEntity, IHasParentLanguageEntity, IHasNodeNumber, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, IStatusChangingEntity, IEntityWithLastComment

    ''' <summary>
    ''' Starts every child collection empty so AccessRights, LanguageView and AttachLanguageEntity
    ''' can cast or add to them on a new instance without a Nothing check.
    ''' </summary>
    Public Sub New()
        RndvPlIcAc = New HashSet(Of RndvPlIcAc)
        RndvPlIcAu = New HashSet(Of RndvPlIcAu)
        RndvPlIi = New HashSet(Of RndvPlIi)
        RndvPlIcLang = New HashSet(Of RndvPlIcLang)
    End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Forwards to the public DESCRIPTION, so reads and writes through the interface follow the
    ''' same main-or-language routing.
    ''' </summary>
    Private Property IInfoCardEntity_DESCRIPTION As String Implements IInfoCardEntity.DESCRIPTION
        Get
            Return DESCRIPTION
        End Get
        Set(value As String)
            DESCRIPTION = value
        End Set
    End Property

    Private Property IInfoCardEntity_DSP_TITLE As String Implements IInfoCardEntity.DSP_TITLE
        Get
            Return DSP_TITLE
        End Get
        Set(value As String)
            DSP_TITLE = value
        End Set
    End Property

    Private Property IInfoCardEntity_IC_SHORT_DESC As String Implements IInfoCardEntity.IC_SHORT_DESC
        Get
            Return IC_SHORT_DESC
        End Get
        Set(value As String)
            IC_SHORT_DESC = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to LOG_HS, so the interface value goes through the same string conversion as the
    ''' public property.
    ''' </summary>
    Private Property IInfoCardEntity_LOG_HS As NullableBool Implements IInfoCardEntity.LOG_HS
        Get
            Return LOG_HS
        End Get
        Set(value As NullableBool)
            LOG_HS = value
        End Set
    End Property

    Private Property IInfoCardEntity_MANUALLY_ADDED As NullableBool Implements IInfoCardEntity.MANUALLY_ADDED
        Get
            Return MANUALLY_ADDED
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED = value
        End Set
    End Property

    ''' <summary>
    ''' The ThreeState interface members forward to properties that keep their state in HIDDEN_STR
    ''' and IS_PROTECTED_STR.
    ''' </summary>
    Private Property IInfoCardEntity_HIDDEN As ThreeState Implements IInfoCardEntity.HIDDEN
        Get
            Return HIDDEN
        End Get
        Set(value As ThreeState)
            HIDDEN = value
        End Set
    End Property

    Private Property IInfoCardEntity_IS_PROTECTED As ThreeState Implements IInfoCardEntity.IS_PROTECTED
        Get
            Return IS_PROTECTED
        End Get
        Set(value As ThreeState)
            IS_PROTECTED = value
        End Set
    End Property

    Private Property IInfoCardEntity_WINSIZE_Y As Decimal Implements IInfoCardEntity.WINSIZE_Y
        Get
            Return WINSIZE_Y
        End Get
        Set(value As Decimal)
            WINSIZE_Y = value
        End Set
    End Property

    Private Property IInfoCardEntity_WINSIZE_X As Decimal Implements IInfoCardEntity.WINSIZE_X
        Get
            Return WINSIZE_X
        End Get
        Set(value As Decimal)
            WINSIZE_X = value
        End Set
    End Property

    Private Property IInfoCardEntity_IC_CLASS As String Implements IInfoCardEntity.IC_CLASS
        Get
            Return IC_CLASS
        End Get
        Set(value As String)
            IC_CLASS = value
        End Set
    End Property

    ''' <summary>
    ''' This entity has no storage for either execution date: the getter has no Return, so it yields
    ''' Nothing, which is why warning BC42105 is disabled around this block, and any value set is
    ''' dropped.
    ''' </summary>
    Private Property IInfoCardEntity_EXEC_START_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_START_DATE
        Get
        End Get
        Set(value As DateTimeOffset?)
        End Set
    End Property

    Private Property IInfoCardEntity_EXEC_END_DATE As DateTimeOffset? Implements IInfoCardEntity.EXEC_END_DATE
        Get
        End Get
        Set(value As DateTimeOffset?)
        End Set
    End Property

    ''' <summary>
    ''' The interface access right is the AR column, read and written through its description
    ''' string.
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
    ''' Builds a new list on each call, so adding to the result does not change RndvPlIcAc.
    ''' </summary>
    Private ReadOnly Property IEntityWithAccessRights_AccessRights As IEnumerable(Of IAccessRightEntity) Implements IEntityWithAccessRights.AccessRights
        Get
            Return RndvPlIcAc.Cast(Of IAccessRightEntity).ToList()
        End Get
    End Property

    ''' <summary>
    ''' The parent for language lookups is the related RndvIp; the result is Nothing when that
    ''' navigation property is not set.
    ''' </summary>
    Private ReadOnly Property IHasParentLanguageEntity_ParentView As IHasLanguageEntity Implements IHasParentLanguageEntity.ParentView
        Get
            Return RndvIp
        End Get
    End Property

    ''' <summary>
    ''' Pairs each localizable property on RndvPlIcLang with the matching property on RndvIpLang;
    ''' IC_SHORT_DESC pairs with SHORT_DESC, whose name differs. GetOrAdd is keyed by the runtime
    ''' type name, so the dictionary literal is built on every call but only the first one for a
    ''' name is stored and returned afterwards.
    ''' </summary>
    Friend ReadOnly Property LocalizablePropertyNameMapping As Dictionary(Of PropertyInfo, PropertyInfo) Implements IHasOverridableLanguageEntity.LocalizablePropertyNameMapping
        Get
            Return LanguageMetadataCache.LocalizablePropertyMappings.GetOrAdd(
                Me.GetType().Name, New Dictionary(Of PropertyInfo, PropertyInfo) From {
                    {GetType(RndvPlIcLang).GetProperty("IC_SHORT_DESC"), GetType(RndvIpLang).GetProperty("SHORT_DESC")},
                    {GetType(RndvPlIcLang).GetProperty("DESCRIPTION"), GetType(RndvIpLang).GetProperty("DESCRIPTION")},
                    {GetType(RndvPlIcLang).GetProperty("DSP_TITLE"), GetType(RndvIpLang).GetProperty("DSP_TITLE")}
    })
        End Get
    End Property

    ''' <summary>
    ''' Reading returns IC_SHORT_DESC_COMPUTED when the language delegate is set, otherwise
    ''' IC_SHORT_DESC_MAIN. Writing turns blank input into Nothing, so "  " is stored as Nothing. It
    ''' then sends the value either to the delegate or to the main column. The computed copy is
    ''' updated in both cases, so a read in delegate mode returns what was last written.
    ''' </summary>
    <IgnoreTrack>
    Public Property IC_SHORT_DESC As String
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return IC_SHORT_DESC_COMPUTED
            Else
                Return IC_SHORT_DESC_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If AddLanguageInstanceDelegate IsNot Nothing Then
                ' Single throws unless exactly one localizable property registered for RndvPlIc is
                ' named IC_SHORT_DESC, so the cache must hold that name once.
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvPlIc)).Single(Function(x) x.Name = "IC_SHORT_DESC"), value, Me)
            Else
                IC_SHORT_DESC_MAIN = value
            End If

            IC_SHORT_DESC_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same routing as IC_SHORT_DESC. With no delegate, setting "" leaves DESCRIPTION_MAIN
    ''' as Nothing, and the getter then reads Nothing.
    ''' </summary>
    <IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            Else
                Return DESCRIPTION_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvPlIc)).Single(Function(x) x.Name = "DESCRIPTION"), value, Me)
            Else
                DESCRIPTION_MAIN = value
            End If
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a plain property with no logic here; it is separate from ParentView, which always
    ''' reads RndvIp.
    ''' </summary>
    Friend Property OverridableParentView As IHasLanguageEntity Implements IHasOverridableLanguageEntity.OverridableParentView

    ''' <summary>
    ''' Uses the same blank-to-Nothing and delegate routing as the other localizable texts; the
    ''' attribute marks DSP_TITLE as overridable.
    ''' </summary>
    <CanBeOverriden("DSP_TITLE")>
    <IgnoreTrack>
    Public Property DSP_TITLE As String
        Get
            If AddLanguageInstanceDelegate IsNot Nothing Then
                Return DSP_TITLE_COMPUTED
            Else
                Return DSP_TITLE_MAIN
            End If
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                value = Nothing
            End If
            If AddLanguageInstanceDelegate IsNot Nothing Then
                AddLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties(NameOf(RndvPlIc)).Single(Function(x) x.Name = "DSP_TITLE"), value, Me)
            Else
                DSP_TITLE_MAIN = value
            End If
            DSP_TITLE_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' This single field selects the mode for all three localizable properties. Assigning it after
    ''' values were written through the main path leaves the COMPUTED copies holding those values,
    ''' and the getters then return those copies.
    ''' </summary>
    <IgnoreSerialization>
    Private Property AddLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Returns a snapshot list of RndvPlIcLang cast to ILanguageEntity, so changes to the list are
    ''' not written back.
    ''' </summary>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            Return RndvPlIcLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    ''' <summary>
    ''' Ignores Nothing; any other entity is added directly to RndvPlIcLang.
    ''' </summary>
    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        If aLangEntity IsNot Nothing Then
            RndvPlIcLang.Add(aLangEntity)
        End If
    End Sub

    ''' <summary>
    ''' NodeNumber is another name for ICNODE, which is part of the key, so changing it changes the
    ''' record's identity.
    ''' </summary>
    Property NodeNumber As Decimal Implements IHasNodeNumber.NodeNumber
        Get
            Return Me.ICNODE
        End Get
        Set(value As Decimal)
            Me.ICNODE = value
        End Set
    End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

    ''' <summary>
    ''' PL, IC and ICNODE carry EntityKey positions 1, 2 and 5; together they identify the record.
    ''' </summary>
    <EntityKey(1)>
    Public Property PL As Decimal

    <EntityKey(2)>
    Public Property IC As Decimal

    ''' <summary>
    ''' Each COMPUTED/MAIN pair has a protected setter, so outside code must write through the
    ''' public localizable property, which keeps the pair in step.
    ''' </summary>
    Private _IC_SHORT_DESC_COMPUTED As String
    <Obsolete>
    Public Property IC_SHORT_DESC_COMPUTED As String
        Protected Set(value As String)
            _IC_SHORT_DESC_COMPUTED = value
        End Set
        Get
            Return _IC_SHORT_DESC_COMPUTED
        End Get
    End Property

    Private _IC_SHORT_DESC_MAIN As String
    <Obsolete>
    Public Property IC_SHORT_DESC_MAIN As String
        Protected Set(value As String)
            _IC_SHORT_DESC_MAIN = value
        End Set
        Get
            Return _IC_SHORT_DESC_MAIN
        End Get
    End Property

    <EntityKey(5)>
    Public Property ICNODE As Decimal

    ''' <summary>
    ''' IP_VERSION, NEXT_II, LC, LC_VERSION and SS are nullable, so Nothing is a valid stored state
    ''' for them.
    ''' </summary>
    Public Property IP_VERSION As Decimal?

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete>
    Public Property DESCRIPTION_COMPUTED As String
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete>
    Public Property DESCRIPTION_MAIN As String
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
        Get
            Return _DESCRIPTION_MAIN
        End Get
    End Property

    Public Property WINSIZE_X As Decimal

    Public Property WINSIZE_Y As Decimal

    ''' <summary>
    ''' The stored column is the enum description text; IS_PROTECTED converts it in both directions,
    ''' so code should set IS_PROTECTED rather than the string.
    ''' </summary>
    Private _IS_PROTECTED_STR As String
    <Obsolete>
    Public Property IS_PROTECTED_STR As String
        Protected Set(value As String)
            _IS_PROTECTED_STR = value
        End Set
        Get
            Return _IS_PROTECTED_STR
        End Get
    End Property

    ''' <summary>
    ''' Warning: this column is required for query on other FK table
    ''' Use this property to save, not IS_PROTECTED_STR
    ''' </summary>
    Public Property IS_PROTECTED As ThreeState
        Get
            ' Converts on every read, so a value written to the string column by other means is
            ' picked up on the next access.
            Return ConvertThreeState(IS_PROTECTED_STR)
        End Get
        Set(value As ThreeState)
            IS_PROTECTED_STR = value.GetDescription
        End Set
    End Property

    Private _HIDDEN_STR As String
    <Obsolete>
    Public Property HIDDEN_STR As String
        Protected Set(value As String)
            _HIDDEN_STR = value
        End Set
        Get
            Return _HIDDEN_STR
        End Get
    End Property

    ''' <summary>
    ''' A round trip stores HIDDEN as value.GetDescription and reads it back through
    ''' ConvertThreeState, so the two must agree for each ThreeState member.
    ''' </summary>
    Public Property HIDDEN As ThreeState
        Get
            Return ConvertThreeState(HIDDEN_STR)
        End Get
        Set(value As ThreeState)
            HIDDEN_STR = value.GetDescription
        End Set
    End Property

    Private _MANUALLY_ADDED_STR As String
    <Obsolete>
    Public Property MANUALLY_ADDED_STR As String
        Protected Set(value As String)
            _MANUALLY_ADDED_STR = value
        End Set
        Get
            Return _MANUALLY_ADDED_STR
        End Get
    End Property

    ''' <summary>
    ''' Follows the same string-backed pattern using ConvertNullableBool; LOG_HS and ACTIVE below
    ''' work the same way.
    ''' </summary>
    Public Property MANUALLY_ADDED As NullableBool
        Get
            Return ConvertNullableBool(MANUALLY_ADDED_STR)
        End Get
        Set(value As NullableBool)
            MANUALLY_ADDED_STR = value.GetDescription
        End Set
    End Property

    Public Property NEXT_II As Decimal?

    Public Property LAST_COMMENT As String Implements IEntityWithLastComment.LAST_COMMENT

    Public Property IC_CLASS As String

    Private _LOG_HS_STR As String
    <Obsolete>
    Public Property LOG_HS_STR As String
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
        Get
            Return _LOG_HS_STR
        End Get
    End Property

    Public Property LOG_HS As NullableBool
        Get
            Return ConvertNullableBool(LOG_HS_STR)
        End Get
        Set(value As NullableBool)
            LOG_HS_STR = value.GetDescription
        End Set
    End Property

    Private _ALLOW_MODIFY_STR As String
    <Obsolete>
    Public Property ALLOW_MODIFY_STR As String
        Protected Set(value As String)
            _ALLOW_MODIFY_STR = value
        End Set
        Get
            Return _ALLOW_MODIFY_STR
        End Get
    End Property

    ''' <summary>
    ''' ALLOW_MODIFY is the lifecycle interface member itself, so lifecycle code reads and writes
    ''' this conversion directly.
    ''' </summary>
    Public Property ALLOW_MODIFY As AllowModify Implements IEntityWithLifecycle.ALLOW_MODIFY
        Get
            Return ConvertAllowModify(ALLOW_MODIFY_STR)
        End Get
        Set(value As AllowModify)
            ALLOW_MODIFY_STR = value.GetDescription
        End Set
    End Property

    Private _ACTIVE_STR As String
    <Obsolete>
    Public Property ACTIVE_STR As String
        Protected Set(value As String)
            _ACTIVE_STR = value
        End Set
        Get
            Return _ACTIVE_STR
        End Get
    End Property

    Public Property ACTIVE As NullableBool Implements IDeactivatableEntity.ACTIVE
        Get
            Return ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC

    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION

    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS

    Private _AR_STR As String
    <Obsolete>
    Public Property AR_STR As String
        Protected Set(value As String)
            _AR_STR = value
        End Set
        Get
            Return _AR_STR
        End Get
    End Property

    ''' <summary>
    ''' Warning: this column is required for query on other FK table
    ''' </summary>
    Public Property AR As AccessRight
        Get
            ' AR is converted from AR_STR on each read, and IEntityWithAccessRights.AccessRight
            ' forwards here.
            Return ConvertAccessRight(AR_STR)
        End Get
        Set(value As AccessRight)
            AR_STR = value.GetDescription
        End Set
    End Property

    Public Property IMG_LINK As String

    Private _DSP_TITLE_COMPUTED As String
    <Obsolete>
    Public Property DSP_TITLE_COMPUTED As String
        Protected Set(value As String)
            _DSP_TITLE_COMPUTED = value
        End Set
        Get
            Return _DSP_TITLE_COMPUTED
        End Get
    End Property

    Private _DSP_TITLE_MAIN As String
    <Obsolete>
    Public Property DSP_TITLE_MAIN As String
        Protected Set(value As String)
            _DSP_TITLE_MAIN = value
        End Set
        Get
            Return _DSP_TITLE_MAIN
        End Get
    End Property

    Private _FREQ_TP_STR As String
    <Obsolete>
    Public Property FREQ_TP_STR As String
        Protected Set(value As String)
            _FREQ_TP_STR = value
        End Set
        Get
            Return _FREQ_TP_STR
        End Get
    End Property

    ''' <summary>
    ''' The frequency type is stored as its description in FREQ_TP_STR and parsed by
    ''' ConvertFrequencyType on read.
    ''' </summary>
    Public Property FREQ_TP As FrequencyType
        Get
            Return ConvertFrequencyType(FREQ_TP_STR)
        End Get
        Set(value As FrequencyType)
            FREQ_TP_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Created lazily on first access and never replaced afterwards, so every caller shares and
    ''' appends to the same list for this instance.
    ''' </summary>
    Private mLifeCycleEvaluationPath As List(Of Decimal?) = Nothing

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
    ''' Once WHAT holds the description of What.ACTIVATE, later assignments are ignored. For
    ''' example, setting ACTIVATE and then another value leaves ACTIVATE in place.
    ''' </summary>
    Public Property WHAT As String Implements IAuditable.WHAT
        Get
            Return mWHAT
        End Get
        Set(value As String)
            'Maybe some other condition, but actually it would be sufficient due to potential null value on DB
            If mWHAT <> Global.RnD.Common.Enums.What.ACTIVATE.GetDescription Then
                mWHAT = value
            End If
        End Set
    End Property

    Public Property WHAT_DESCRIPTION As String Implements IAuditable.WHAT_DESCRIPTION

    Public Property TR_SEQ As Decimal Implements IAuditable.TR_SEQ

    Public Property EV_SEQ As Decimal Implements IAuditable.EV_SEQ

    ''' <summary>
    ''' Defaults to True, so auditing applies unless a caller switches it off for this instance.
    ''' </summary>
    Public Property EnableHistory As Boolean = True Implements IAuditable.EnableHistory

    ''' <summary>
    ''' This entity provides its own auditable view by returning itself.
    ''' </summary>
    ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property

#Region "Navigation Properties"

    ''' <summary>
    ''' The navigation properties are Overridable, which lets Entity Framework substitute
    ''' lazy-loading proxies.
    ''' </summary>
    Public Overridable Property RndvPl As RndvPl

    Public Overridable Property RndvLc As RndvLc

    ''' <summary>
    ''' This is the collection behind AccessRights.
    ''' </summary>
    <AccessRightObject>
    Public Overridable Property RndvPlIcAc As ICollection(Of RndvPlIcAc)

    Public Overridable Property RndvPlIcAu As ICollection(Of RndvPlIcAu)

    Public Overridable Property RndvPlIi As ICollection(Of RndvPlIi)

    ''' <summary>
    ''' This is the source of ParentView for language lookups.
    ''' </summary>
    <ConfigurationalObject>
    Public Overridable Property RndvIp As RndvIp

    ''' <summary>
    ''' Holds the language rows returned by LanguageView and appended to by AttachLanguageEntity.
    ''' </summary>
    Public Overridable Property RndvPlIcLang As ICollection(Of RndvPlIcLang)

    Public Overridable Property RndvSs As RndvSs

#End Region

    ''' <summary>
    ''' The text comes from the shared RnDConnection.GetStringFunction rather than from anything
    ''' defined in this class.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

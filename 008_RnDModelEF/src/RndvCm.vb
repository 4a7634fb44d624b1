' Defines two storage-mapped entities whose localizable text is read and written through a
' language delegate when one is attached, and through plain main-text fields otherwise. Enumerated
' flags are stored as strings in obsolete *_STR properties. Reads convert those strings with
' EdmFunctions, and writes store the enum's GetDescription text. RndvCm also carries lifecycle,
' audit and transfer fields and several navigation collections. RndvWdg describes a widget by
' type, category, action, link and license. Both classes hand ToString to
' RnDConnection.GetStringFunction.
Imports RnD.Common.Enums
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Common.MetaData
Imports RnD.Common.History
Imports RnD.Model.EF.Enums

''' <summary>
''' Class attributes tie this entity to an object type and name RndvCmHs and RndvCmHsDetails as its
''' history types.
''' </summary>
<Attributes.ObjectType(ObjectType.Competence, 6)>
<Attributes.HistoryTable(GetType(RndvCmHs))>
<Attributes.HistoryDetails(GetType(RndvCmHsDetails))>
Public Class RndvCm
    Inherits BaseEntity
    Implements IHasLanguageEntity, IHasDescriptions, IEntityWithLifecycle, IAuditable, IHasAuditableEntity, IDeactivatableEntity, ITransferableEntityWithoutVersioning, IHasSequence, IStatusChangingEntity, IAssignableToWorkspace

#Region "Language Text Properties"

    Private _SHORT_DESC_COMPUTED As String
    ''' <summary>
    ''' Holds the value last written through SHORT_DESC and is what SHORT_DESC returns while a
    ''' language delegate is attached; the protected setter keeps outside code from writing it
    ''' directly.
    ''' </summary>
    <Obsolete> Public Property SHORT_DESC_COMPUTED As String
        Get
            Return _SHORT_DESC_COMPUTED
        End Get
        Protected Set(value As String)
            _SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _SHORT_DESC_MAIN As String
    ''' <summary>
    ''' Backing text used by SHORT_DESC when no language delegate is attached.
    ''' </summary>
    <Obsolete> Public Property SHORT_DESC_MAIN As String
        Get
            Return _SHORT_DESC_MAIN
        End Get
        Protected Set(value As String)
            _SHORT_DESC_MAIN = value
        End Set
    End Property

    Public Property SHORT_DESC As String Implements IHasDescriptions.SHORT_DESC
        Get
            ' The delegate's presence alone picks the source: computed text with a delegate, main
            ' text without one.
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return SHORT_DESC_COMPUTED
            End If
            Return SHORT_DESC_MAIN
        End Get
        Set(value As String)
            ' Empty or whitespace-only input is normalised to Nothing, so "" and "   " both clear
            ' the text.
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' With a delegate, the SHORT_DESC metadata entry for "RndvCm" is looked up and handed
            ' over with the value and this entity; Single throws unless exactly one cached entry
            ' has that name. Without a delegate, the main text is written directly.
            If UpdateLanguageInstanceDelegate Is Nothing = False Then UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCm").Single(Function(x) x.Name = "SHORT_DESC"), value, Me) Else SHORT_DESC_MAIN = value
            ' Written in both branches, so a read under a delegate returns the value just set.
            SHORT_DESC_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete> Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete> Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    Public Property DESCRIPTION As String Implements IHasDescriptions.DESCRIPTION
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            End If
            Return DESCRIPTION_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' Same routing as SHORT_DESC, keyed by the "DESCRIPTION" metadata entry.
            If UpdateLanguageInstanceDelegate Is Nothing = False Then UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvCm").Single(Function(x) x.Name = "DESCRIPTION"), value, Me) Else DESCRIPTION_MAIN = value
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Private and set only through IHasLanguageEntity; excluded from serialization. Whether it is
    ''' Nothing decides which backing field every text property uses.
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    <Attributes.IgnoreSerialization>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a new list each call, so adding to it leaves RndvCmLang unchanged; use
            ' AttachLanguageEntity to add.
            Return RndvCmLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored; with the default HashSet, an entity already present is not added
        ' twice.
        If aLangEntity Is Nothing = False Then RndvCmLang.Add(aLangEntity)
    End Sub
#End Region

#Region "System Properties"

    ''' <summary>
    ''' Primary key, marked as key part 1.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property CM As Decimal

    Private _LOG_HS_STR As String
    <Obsolete> Public Property LOG_HS_STR As String
        Get
            Return _LOG_HS_STR
        End Get
        Protected Set(value As String)
            _LOG_HS_STR = value
        End Set
    End Property

    Public Property LOG_HS As NullableBool
        Get
            ' The stored string is converted on every read, so the string column and the enum
            ' always stay in step.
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
            ' Converted from the stored string on read; the setter stores the enum's description.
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
            ' Implements IDeactivatableEntity; backed by the ACTIVE_STR string in the same way as
            ' LOG_HS.
            Return EdmFunctions.ConvertNullableBool(ACTIVE_STR)
        End Get
        Set(value As NullableBool)
            ACTIVE_STR = value.GetDescription
        End Set
    End Property

    ''' <summary>
    ''' Lifecycle fields are nullable, so an entity can exist without a lifecycle or status
    ''' assigned.
    ''' </summary>
    Public Property LC As Decimal? Implements IEntityWithLifecycle.LC
    Public Property LC_VERSION As Decimal? Implements IEntityWithLifecycle.LC_VERSION
    Public Property SS As Decimal? Implements IEntityWithLifecycle.SS
    Public Property LAST_MODIFIED As DateTimeOffset? Implements ITransferableEntityWithoutVersioning.LAST_MODIFIED

    ''' <summary>
    ''' Auto-property with a protected setter, unlike the other *_STR fields, which use explicit
    ''' backing fields.
    ''' </summary>
    <Obsolete> Protected Property TRANSFERRED_STR As String
    Public Property TRANSFERRED As NullableBool Implements ITransferableEntity.TRANSFERRED
        Get
            Return EdmFunctions.ConvertNullableBool(TRANSFERRED_STR)
        End Get
        Set(value As NullableBool)
            TRANSFERRED_STR = value.GetDescription
        End Set
    End Property

    Public Property UNIQUE_ID As Decimal Implements Global.RnD.Common.Interfaces.IEntityWithUniqueId.UNIQUE_ID

    Private Dim mLifeCycleEvaluationPath As List(Of Decimal?)
    ''' <summary>
    ''' Created on first read, so callers never get Nothing, and they can append to the same list
    ''' instance.
    ''' </summary>
    Friend ReadOnly Property LifeCycleEvaluationPath As List(Of Decimal?) Implements IEntityWithLifecycle.LifeCycleEvaluationPath
        Get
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
            ' Once WHAT holds the lifecycle-recalculation marker, later assignments are ignored,
            ' so the marker cannot be overwritten through this setter.
            If mWHAT <> Global.RnD.Common.Enums.What.RECALCULATION_OF_LIFECYCLE_NEEDED.GetDescription Then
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

    ''' <summary>
    ''' The entity is its own auditable entity.
    ''' </summary>
    Public ReadOnly Property AuditableEntity As IAuditable Implements IHasAuditableEntity.AuditableEntity
        Get
            Return Me
        End Get
    End Property


#End Region

#Region "Relationships"

    ''' <summary>
    ''' Navigation collections start as empty HashSets, so they are not Nothing on a new instance;
    ''' Overridable lets Entity Framework supply lazy-loading proxies.
    ''' </summary>
    Public Overridable Property RndvCmLang As ICollection(Of RndvCmLang) = New HashSet(Of RndvCmLang)
    Public Overridable Property RndvCmRt As ICollection(Of RndvCmRt) = New HashSet(Of RndvCmRt)
    Public Overridable Property RndvSs As RndvSs
    Public Overridable Property RndvLc As RndvLc
    Public Overridable Property RndvCmDc As ICollection(Of RndvCmDc) = New HashSet(Of RndvCmDc)
    Public Overridable Property RndvMtCm As ICollection(Of RndvMtCm) = New HashSet(Of RndvMtCm)
    Public Overridable Property RndvUsCm As ICollection(Of RndvUsCm) = New HashSet(Of RndvUsCm)

#End Region

    Public Overrides Function ToString() As String
        ' Formatting is left to whatever function RnDConnection holds.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class

''' <summary>
''' Widget entity with the same language-text pattern as RndvCm, but without history, audit or
''' lifecycle members; its text properties are not bound to IHasDescriptions.
''' </summary>
Public Class RndvWdg
    Inherits BaseEntity
    Implements IHasLanguageEntity, IEntity, IHasSequence

#Region "Language Text Properties"

    Private _TITLE_COMPUTED As String
    <Obsolete> Public Property TITLE_COMPUTED As String
        Get
            Return _TITLE_COMPUTED
        End Get
        Protected Set(value As String)
            _TITLE_COMPUTED = value
        End Set
    End Property

    Private _TITLE_MAIN As String
    <Obsolete> Public Property TITLE_MAIN As String
        Get
            Return _TITLE_MAIN
        End Get
        Protected Set(value As String)
            _TITLE_MAIN = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from tracking by IgnoreTrack; reads and writes follow the same delegate-or-main
    ''' routing as RndvCm.
    ''' </summary>
    <Attributes.IgnoreTrack>
    Public Property TITLE As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return TITLE_COMPUTED
            End If
            Return TITLE_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' The metadata lookup is keyed by "RndvWdg" and "TITLE"; Single throws unless exactly
            ' one cached entry matches.
            If UpdateLanguageInstanceDelegate Is Nothing = False Then UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWdg").Single(Function(x) x.Name = "TITLE"), value, Me) Else TITLE_MAIN = value
            TITLE_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_COMPUTED As String
    <Obsolete> Public Property DESCRIPTION_COMPUTED As String
        Get
            Return _DESCRIPTION_COMPUTED
        End Get
        Protected Set(value As String)
            _DESCRIPTION_COMPUTED = value
        End Set
    End Property

    Private _DESCRIPTION_MAIN As String
    <Obsolete> Public Property DESCRIPTION_MAIN As String
        Get
            Return _DESCRIPTION_MAIN
        End Get
        Protected Set(value As String)
            _DESCRIPTION_MAIN = value
        End Set
    End Property

    <Attributes.IgnoreTrack>
    Public Property DESCRIPTION As String
        Get
            If UpdateLanguageInstanceDelegate IsNot Nothing Then
                Return DESCRIPTION_COMPUTED
            End If
            Return DESCRIPTION_MAIN
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then value = Nothing
            ' Same routing as TITLE, keyed by the "DESCRIPTION" entry for "RndvWdg".
            If UpdateLanguageInstanceDelegate Is Nothing = False Then UpdateLanguageInstanceDelegate.Invoke(LanguageMetadataCache.LocalizableProperties("RndvWdg").Single(Function(x) x.Name = "DESCRIPTION"), value, Me) Else DESCRIPTION_MAIN = value
            DESCRIPTION_COMPUTED = value
        End Set
    End Property

    ''' <summary>
    ''' Delegate to handle addition of language entities 
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Private Property UpdateLanguageInstanceDelegate As AddLanguageInstance Implements IHasLanguageEntity.UpdateLanguageInstanceDelegate

    ''' <summary>
    ''' Provides language entity view
    ''' </summary>
    <Attributes.IgnoreSerialization>
    Friend ReadOnly Property LanguageView As ICollection(Of ILanguageEntity) Implements IHasLanguageEntity.LanguageView
        Get
            ' Returns a fresh snapshot list; changes to it do not reach RndvWdgLang.
            Return RndvWdgLang.Cast(Of ILanguageEntity).ToList
        End Get
    End Property

    Friend Sub AttachLanguageEntity(aLangEntity As ILanguageEntity) Implements IHasLanguageEntity.AttachLanguageEntity
        ' Nothing is ignored; other entities are added to RndvWdgLang.
        If aLangEntity Is Nothing = False Then RndvWdgLang.Add(aLangEntity)
    End Sub
#End Region

#Region "System Properties"

    ''' <summary>
    ''' Primary key, marked as key part 1.
    ''' </summary>
    <Attributes.EntityKey(1)>
    Public Property WDG As Decimal
    ''' <summary>
    ''' Bracketed because TYPE is a Visual Basic keyword.
    ''' </summary>
    Public Property [TYPE] As WidgetType
    Public Property CATEGORY As WidgetCategory
    Public Property ACTION As WidgetAction
    Public Property ICON As String
    Public Property URL As String
    Public Property TK_TP As String
    Public Property CREATED_BY As Decimal?
    ''' <summary>
    ''' Stored as a nullable enum directly, unlike the string-backed flags, so Nothing can mean
    ''' unset.
    ''' </summary>
    Public Property ALLOW_NOTIFICATIONS As NullableBool?

    Public Property APPLIC As String
    Public Property FEATURE As String
    Public Property TOPIC As String
    Public Property LICENSE As LicenseType
    Public Property OBJECT_TYPE As String

    Private _IS_PERSONAL_STR As String
    <Obsolete> Public Property IS_PERSONAL_STR As String
        Get
            Return _IS_PERSONAL_STR
        End Get
        Protected Set(value As String)
            _IS_PERSONAL_STR = value
        End Set
    End Property

    Public Property IS_PERSONAL As ThreeState
        Get
            ' Three-state flag, converted from IS_PERSONAL_STR on read and stored as the enum's
            ' description on write.
            Return EdmFunctions.ConvertThreeState(IS_PERSONAL_STR)
        End Get
        Set(value As ThreeState)
            IS_PERSONAL_STR = value.GetDescription
        End Set
    End Property
    ''' <summary>
    ''' Nullable here and not bound to IEntityWithUniqueId, unlike RndvCm's non-nullable UNIQUE_ID.
    ''' </summary>
    Public Property UNIQUE_ID As Decimal?

#End Region

#Region "Relationships"

    ''' <summary>
    ''' Starts as an empty HashSet, like RndvWdgLang below, so it is not Nothing on a new instance.
    ''' </summary>
    Public Overridable Property RndvLpWdg As ICollection(Of RndvLpWdg) = New HashSet(Of RndvLpWdg)
    Public Overridable Property RndvWdgLang As ICollection(Of RndvWdgLang) = New HashSet(Of RndvWdgLang)

#End Region

    Public Overrides Function ToString() As String
        ' Same formatting hook as RndvCm.ToString.
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
